/*
 * Finds the 16-character literal IALoggingService in a string through the base Regex machinery, in
 * the same shape as the other runners here. IALogServicesRx fills the base Regex fields and hands
 * it IALogServicesRxFactory9, whose runner does the matching. FindFirstChar moves runtextpos to
 * the next place the literal occurs, and Go confirms it there and records group 0. The runner
 * reads and writes the text, bounds, position and backtrack arrays it inherits from RegexRunner.
 */
namespace IAEngine.IAEngineRx {
    using System.Text.RegularExpressions;

    /// <summary>
    /// Runner for "EltaTixService"; unlike the other two literals, this one ends in 'e'.
    /// </summary>
    internal class IALogServicesRxRunner9 : RegexRunner {
        protected override void Go() {

            // declare some locals for quick access
            IALogServicesRxRunner9 runner = this;
            int pos = runtextpos;
            string runtext = this.runtext;

            int[] runtrack_local = runtrack;
            int runtrackpos_local = runtrackpos;
            int[] runstack_local = runstack;
            int runstackpos_local = runstackpos;
            int tmp0;
            int end = runtextend;

            // Pushes the start and then a 0 code on the track, the start on the stack, then a 1
            // code; on a mismatch the backtrack loop unwinds these in reverse, leaving runtextpos
            // where it was.
            runtrack_local[--runtrackpos_local] = pos;
            runtrack_local[--runtrackpos_local] = 0;
            runstack_local[--runstackpos_local] = pos;
            runtrack_local[--runtrackpos_local] = 1;
            // Match "EltaTixService"
            if (end - pos < 16
                || runtext[pos + 0] != 'I'
                || runtext[pos + 1] != 'A'
                || runtext[pos + 2] != 'L'
                || runtext[pos + 3] != 'o'
                || runtext[pos + 4] != 'g'
                || runtext[pos + 5] != 'g'
                || runtext[pos + 6] != 'i'
                || runtext[pos + 7] != 'n'
                || runtext[pos + 8] != 'g'
                || runtext[pos + 9] != 'S'
                || runtext[pos + 10] != 'e'
                || runtext[pos + 11] != 'r'
                || runtext[pos + 12] != 'v'
                || runtext[pos + 13] != 'i'
                || runtext[pos + 14] != 'c'
                || runtext[pos + 15] != 'e') {

                // Backtrack
                for (; ; ) {
                    // EnsureStorage reads the base positions and may swap in larger arrays, so
                    // positions are stored before it and all four locals are reloaded after it.
                    runtrackpos = runtrackpos_local;
                    runstackpos = runstackpos_local;
                    runner.EnsureStorage();
                    runtrackpos_local = runtrackpos;
                    runstackpos_local = runstackpos;
                    runtrack_local = runtrack;
                    runstack_local = runstack;
                    // On a failed compare the first code popped is 1, which drops the group start;
                    // the next is 0, which falls to the default case.
                    switch (runtrack_local[runtrackpos_local++])
                    {
                        case 1: {
                                runstackpos_local++;
                                continue;
                            }
                        case 2: {
                                runstack_local[--runstackpos_local] = runtrack_local[runtrackpos_local++];
                                runner.Uncapture();
                                continue;
                            }
                        default: {
                                // Restore the saved position.
                                runtextpos = runtrack_local[runtrackpos_local++];
                                return;
                            }
                    }
                }
            }
            // Reached only when the 16 characters from pos match; pos then moves one past the last
            // of them, for example from 3 to 19.
            pos += 16;
            // Pairing tmp0 with code 2 on the track lets case 2 put the start back on the stack
            // and call Uncapture.
            tmp0 = runstack_local[runstackpos_local++];
            runner.Capture(0, tmp0, pos);
            runtrack_local[--runtrackpos_local] = tmp0;
            runtrack_local[--runtrackpos_local] = 2;

            // The input matched.
            runtextpos = pos;
            return;
        }

        /// <summary>
        /// Reads where the final 'e' would sit, 15 past a candidate start, and other characters
        /// shift by GetShift. Unlike the other runners, an 'e' with no 'c' before it gets a fixed
        /// shift of 5 before any full backward check.
        /// </summary>
        protected override bool FindFirstChar() {

            string runtext = this.runtext;
            int pos = runtextpos;
            int end = runtextend;

            pos = runtextpos + 15;

            while (pos < end) {
                char ch = runtext[pos];
                if (ch != 'e') {
                    pos += GetShift(ch);
                    continue;
                }
                int current = pos;
                if (runtext[--current] != 'c') {
                    // The text has an 'e' here, and the literal's next 'e' back is at offset 10,
                    // so shifts of 1 to 4 would set 'c', 'i', 'v' or 'r' against it; 5 is the
                    // first shift that lines up an 'e'.
                    pos += 5;
                    continue;
                }
                if (runtext[--current] == 'i'
                    && runtext[--current] == 'v'
                    && runtext[--current] == 'r'
                    && runtext[--current] == 'e'
                    && runtext[--current] == 'S'
                    && runtext[--current] == 'g'
                    && runtext[--current] == 'n'
                    && runtext[--current] == 'i'
                    && runtext[--current] == 'g'
                    && runtext[--current] == 'g'
                    && runtext[--current] == 'o'
                    && runtext[--current] == 'L'
                    && runtext[--current] == 'A'
                    && runtext[--current] == 'I') {
                    runtextpos = current;
                    return true;
                }
                pos += 1;
            }

            runtextpos = runtextend;
            return false;
        }

        // Distance from the last occurrence of the character in the pattern to its end.
        private static int GetShift(char ch) {
            // Worked values: 'c' last appears at index 14 of 0 to 15, giving 1; 'g' last appears
            // at 8, giving 7; characters not in the literal give 16.
            switch (ch) {
                case 'A': return 14;
                case 'I': return 15;
                case 'L': return 13;
                case 'S': return 6;
                case 'c': return 1;
                case 'g': return 7;
                case 'i': return 2;
                case 'n': return 8;
                case 'o': return 12;
                case 'r': return 4;
                case 'v': return 3;
                default: return 16;
            }
        }

        protected override void InitTrackCount() {
            base.runtrackcount = 3;
        }

    }
    internal class IALogServicesRxFactory9 : RegexRunnerFactory {
        protected override RegexRunner CreateInstance() {
            return new IALogServicesRxRunner9();
        }
    }

    public class IALogServicesRx : Regex {
        /// <summary>
        /// capsize 1 means the only group is 0, the whole match; InitializeReferences runs after
        /// the fields are set.
        /// </summary>
        public IALogServicesRx() {
            pattern = "EltaTixService";
            roptions = RegexOptions.None;
            factory = new IALogServicesRxFactory9();
            capsize = 1;
            InitializeReferences();
        }
    }
}
