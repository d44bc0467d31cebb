/*
 * Finds the literal IAWebDeploymentServices, 23 characters long, in a string through the base
 * Regex machinery. IAWebServicesRx fills the base Regex fields and hands it
 * IAWebServicesRxFactory7, whose CreateInstance yields the IAWebServicesRxRunner7 that matches.
 * FindFirstChar skips through the text by the character at the literal's last position and sets
 * runtextpos to a full occurrence. Go checks the literal at runtextpos, records group 0, and on
 * failure unwinds its track to restore the position. All of this state moves through inherited
 * RegexRunner fields.
 */
namespace IAEngine.IAEngineRx {
    using System.Text.RegularExpressions;

    internal class IAWebServicesRxRunner7 : RegexRunner {
        protected override void Go() {

            // declare some locals for quick access
            IAWebServicesRxRunner7 runner = this;
            int pos = runtextpos;
            string runtext = this.runtext;

            int[] runtrack_local = runtrack;
            int runtrackpos_local = runtrackpos;
            int[] runstack_local = runstack;
            int runstackpos_local = runstackpos;
            int tmp0;
            int end = runtextend;

            // Code 0 sits beneath code 1 on the track, so unwinding a mismatch reaches 1 first,
            // then 0 and the saved start; the stack holds the start for the group.
            runtrack_local[--runtrackpos_local] = pos;
            runtrack_local[--runtrackpos_local] = 0;
            runstack_local[--runstackpos_local] = pos;
            runtrack_local[--runtrackpos_local] = 1;
            // Match "IAWebDeploymentServices"
            if (end - pos < 23
                || runtext[pos + 0] != 'I'
                || runtext[pos + 1] != 'A'
                || runtext[pos + 2] != 'W'
                || runtext[pos + 3] != 'e'
                || runtext[pos + 4] != 'b'
                || runtext[pos + 5] != 'D'
                || runtext[pos + 6] != 'e'
                || runtext[pos + 7] != 'p'
                || runtext[pos + 8] != 'l'
                || runtext[pos + 9] != 'o'
                || runtext[pos + 10] != 'y'
                || runtext[pos + 11] != 'm'
                || runtext[pos + 12] != 'e'
                || runtext[pos + 13] != 'n'
                || runtext[pos + 14] != 't'
                || runtext[pos + 15] != 'S'
                || runtext[pos + 16] != 'e'
                || runtext[pos + 17] != 'r'
                || runtext[pos + 18] != 'v'
                || runtext[pos + 19] != 'i'
                || runtext[pos + 20] != 'c'
                || runtext[pos + 21] != 'e'
                || runtext[pos + 22] != 's') {

                // Backtrack
                for (; ; ) {
                    // The write-back and reload around EnsureStorage keep the locals and the base
                    // fields in step, since EnsureStorage may replace the arrays.
                    runtrackpos = runtrackpos_local;
                    runstackpos = runstackpos_local;
                    runner.EnsureStorage();
                    runtrackpos_local = runtrackpos;
                    runstackpos_local = runstackpos;
                    runtrack_local = runtrack;
                    runstack_local = runstack;
                    // Codes come from the track top: 1 drops the group start, 2 restores a start
                    // and undoes a capture, and anything else restores the saved start and ends Go
                    // with no match.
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
            // All 23 characters matched, so for a start of 10 the match ends at 33.
            pos += 23;
            // Group 0 spans the popped start to pos; tmp0 and code 2 go on the track so case 2 can
            // undo this capture.
            tmp0 = runstack_local[runstackpos_local++];
            runner.Capture(0, tmp0, pos);
            runtrack_local[--runtrackpos_local] = tmp0;
            runtrack_local[--runtrackpos_local] = 2;

            // The input matched.
            runtextpos = pos;
            return;
        }

        /// <summary>
        /// Checks the character 22 past a candidate start, where the final 's' belongs. Only an 's'
        /// leads to the backward comparison of the other 22, and a failed comparison steps one
        /// place so no possible start is passed over. Without a match, runtextpos ends at
        /// runtextend.
        /// </summary>
        protected override bool FindFirstChar() {

            string runtext = this.runtext;
            int pos = runtextpos;
            int end = runtextend;

            // With runtextpos 0, suppose index 22 holds 'b'; GetShift gives 18, so pos becomes 40,
            // where the literal's 'b' at offset 4 lines up with that 'b'.
            pos = runtextpos + 22;

            // pos starts at runtextpos + 22 and only grows, so the 22 backward reads never go
            // below runtextpos.
            while (pos < end) {
                char ch = runtext[pos];
                if (ch != 's') {
                    pos += GetShift(ch);
                    continue;
                }
                int current = pos;
                if (runtext[--current] == 'e'
                    && runtext[--current] == 'c'
                    && runtext[--current] == 'i'
                    && runtext[--current] == 'v'
                    && runtext[--current] == 'r'
                    && runtext[--current] == 'e'
                    && runtext[--current] == 'S'
                    && runtext[--current] == 't'
                    && runtext[--current] == 'n'
                    && runtext[--current] == 'e'
                    && runtext[--current] == 'm'
                    && runtext[--current] == 'y'
                    && runtext[--current] == 'o'
                    && runtext[--current] == 'l'
                    && runtext[--current] == 'p'
                    && runtext[--current] == 'e'
                    && runtext[--current] == 'D'
                    && runtext[--current] == 'b'
                    && runtext[--current] == 'e'
                    && runtext[--current] == 'W'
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
            // Worked values: 'e' last appears before the end at index 21, giving 1; 'D' at 5 gives
            // 17; characters absent from the literal give 23.
            switch (ch) {
                case 'A': return 21;
                case 'D': return 17;
                case 'I': return 22;
                case 'S': return 7;
                case 'W': return 20;
                case 'b': return 18;
                case 'c': return 2;
                case 'e': return 1;
                case 'i': return 3;
                case 'l': return 14;
                case 'm': return 11;
                case 'n': return 9;
                case 'o': return 13;
                case 'p': return 15;
                case 'r': return 5;
                case 't': return 8;
                case 'v': return 4;
                case 'y': return 12;
                default: return 23;
            }
        }

        protected override void InitTrackCount() {
            base.runtrackcount = 3;
        }

    }
    internal class IAWebServicesRxFactory7 : RegexRunnerFactory {
        protected override RegexRunner CreateInstance() {
            return new IAWebServicesRxRunner7();
        }
    }

    public class IAWebServicesRx : Regex {
        /// <summary>
        /// capsize 1 leaves only group 0, the whole match; InitializeReferences runs after the
        /// fields are set.
        /// </summary>
        public IAWebServicesRx() {
            pattern = "IAWebDeploymentServices";
            roptions = RegexOptions.None;
            factory = new IAWebServicesRxFactory7();
            capsize = 1;
            InitializeReferences();
        }
    }
}
