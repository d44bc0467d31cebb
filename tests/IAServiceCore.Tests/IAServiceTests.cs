using System;
using System.IO;
using IAServiceCore;
using Microsoft.Win32;
using Xunit;

namespace IAServiceCore.Tests
{
    // One class, so the tests run in turn: IAService caches the root it reads first.
    public class IAServiceTests
    {
        static readonly string Root = Path.Combine(Path.GetTempPath(), "IAStoreTests");

        // Seeds the values IAService reads (the DrameVo tests seed the same ones) and the shipped services.cfg.
        static RegistryKey Seed()
        {
            Directory.CreateDirectory(Path.Combine(Root, "Config"));
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config", "services.cfg"),
                Path.Combine(Root, "Config", "services.cfg"), true);
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            key.SetValue("FileRoot", Root);
            key.SetValue("LocalLogFile", Path.Combine(Root, "Log"));
            return key;
        }

        [Fact]
        public void StoreLookupsResolveUnderTheRegistryRoot()
        {
            Seed();
            File.WriteAllText(Path.Combine(Root, "Messages.csv"), "");
            Assert.Equal(Path.Combine(Root, "Config", "services.cfg"), IAService.FindConfig());
            Assert.Equal(Path.Combine(Root, "Config"), IAService.FindConfigPath());
            Assert.Equal(Path.Combine(Root, "Messages.csv"), IAService.FindFile("Messages.csv", true));
            Assert.Equal(Path.Combine(Root, "Config", "services.cfg"), IAService.FindFile("Config", "services.cfg"));
            Assert.Null(IAService.FindFile("NoSuchDir", "services.cfg"));
            Assert.True(Directory.Exists(IAService.FindTemp()));
        }

        [Fact]
        public void LocalLogFileIsADailyFileInsideTheLogFolder()
        {
            Seed();
            DateTime d = DateTime.Today;
            Assert.Equal(Path.Combine(Root, "Log", "IALog_" + d.Day + "_" + d.Month + "_" + d.Year + ".txt"), IAService.LocalLogFile());
            Assert.True(Directory.Exists(Path.Combine(Root, "Log")));
        }

        [Fact]
        public void OptionsAreSubstringsOfTheOptimizeValue()
        {
            RegistryKey key = Seed();
            object old = key.GetValue("Optimize");
            key.SetValue("Optimize", "UseSchemaMDX LocalCubCache");
            try
            {
                Assert.True(IAService.IsOptOption("LocalCubCache"));
                Assert.False(IAService.IsOptOption("RS-MHTML"));
            }
            finally
            {
                // The engine tests share these values: an option left on changes what they load.
                if (old == null) key.DeleteValue("Optimize", false); else key.SetValue("Optimize", old);
            }
        }

        [Fact]
        public void SolveOrderFallsBackToTheMachineKeysPastTheDefault()
        {
            RegistryKey key = Seed();
            const string userKey = @"Software\BridaTix\Excel Edition\4.0";
            Assert.NotEqual(userKey, IAService.OurKey);
            RegistryKey user = IAService.MachineKey.CreateSubKey(userKey);
            object old = key.GetValue("SumSolveOrder"), oldUser = user.GetValue("SumSolveOrder");
            key.SetValue("SumSolveOrder", "-7000");
            user.SetValue("SumSolveOrder", "25");
            try
            {
                Assert.Equal(25, IAService.SumSolveOrder());
            }
            finally
            {
                // The engine tests build their MDX with this solve order.
                if (old == null) key.DeleteValue("SumSolveOrder", false); else key.SetValue("SumSolveOrder", old);
                if (oldUser == null) user.DeleteValue("SumSolveOrder", false); else user.SetValue("SumSolveOrder", oldUser);
            }
        }
    }
}
