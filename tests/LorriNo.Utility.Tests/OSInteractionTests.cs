using LorriNo.Utility;
using Xunit;

namespace LorriNo.Tests
{
    public class OSInteractionTests
    {
        /// <summary>Off Windows there is no Task Scheduler to open: the job ends in its own message.</summary>
        [Fact]
        public void LaunchTaskSchedulerOffWindowsShowsTheDocumentationMessage()
        {
            using (MessageBoxCloser boxes = new MessageBoxCloser())
            {
                OSInteraction.LaunchTaskScheduler();
                Assert.Equal(OperatingSystemGroup.Other, OSInteraction.Group);
                Assert.Single(boxes.Texts);
                Assert.StartsWith("Please consult the documentation on how to schedule tasks", boxes.Texts[0]);
            }
        }
    }
}
