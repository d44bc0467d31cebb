/*
 * Finds the literal IAApplicationLibraryServices in a string through the base Regex matching
 * machinery. IAAppServicesRx fills the base Regex fields and hands it IAAppServicesRxFactory8,
 * which makes the IAAppServicesRxRunner8 that does the matching. FindFirstChar moves runtextpos to
 * the next place the whole literal occurs, and Go confirms the literal at runtextpos and records
 * it as group 0. Both methods share the text, its bounds, the position and the track and stack
 * arrays through inherited RegexRunner fields.
 */
namespace IAEngine.IAEngineRx {
    using System.Text.RegularExpressions;

    internal class IAAppServicesRxRunner8 : RegexRunner {
        protected override void Go() {

            // declare some locals for quick access
            IAAppServicesRxRunner8 runner = this;
            int pos = runtextpos;
            string runtext = this.runtext;

            int[] runtrack_local = runtrack;
            int runtrackpos_local = runtrackpos;
            int[] runstack_local = runstack;
            int runstackpos_local = runstackpos;
            int tmp0;
            int end = runtextend;

            // The track gets the start, then a 0 code, then a 1 code, and the stack gets the start
            // as the group-0 start. Backtracking pops from the top, so a failed attempt first
            // drops that stack entry on code 1, then reaches 0 and restores runtextpos.
            runtrack_local[--runtrackpos_local] = pos;
            runtrack_local[--runtrackpos_local] = 0;
            runstack_local[--runstackpos_local] = pos;
            runtrack_local[--runtrackpos_local] = 1;
            // Match "IAApplicationLibraryServices"
            if (end - pos < 28
                || runtext[pos + 0] != 'I'
                || runtext[pos + 1] != 'A'
                || runtext[pos + 2] != 'A'
                || runtext[pos + 3] != 'p'
                || runtext[pos + 4] != 'p'
                || runtext[pos + 5] != 'l'
                || runtext[pos + 6] != 'i'
                || runtext[pos + 7] != 'c'
                || runtext[pos + 8] != 'a'
                || runtext[pos + 9] != 't'
                || runtext[pos + 10] != 'i'
                || runtext[pos + 11] != 'o'
                || runtext[pos + 12] != 'n'
                || runtext[pos + 13] != 'L'
                || runtext[pos + 14] != 'i'
                || runtext[pos + 15] != 'b'
                || runtext[pos + 16] != 'r'
                || runtext[pos + 17] != 'a'
                || runtext[pos + 18] != 'r'
                || runtext[pos + 19] != 'y'
                || runtext[pos + 20] != 'S'
                || runtext[pos + 21] != 'e'
                || runtext[pos + 22] != 'r'
                || runtext[pos + 23] != 'v'
                || runtext[pos + 24] != 'i'
                || runtext[pos + 25] != 'c'
                || runtext[pos + 26] != 'e'
                || runtext[pos + 27] != 's') {

                // Backtrack
                for (; ; ) {
                    // The locals go back to the base fields before EnsureStorage, which may grow
                    // and replace runtrack and runstack; the reloads after it keep the locals on
                    // the current arrays.
                    runtrackpos = runtrackpos_local;
                    runstackpos = runstackpos_local;
                    runner.EnsureStorage();
                    runtrackpos_local = runtrackpos;
                    runstackpos_local = runstackpos;
                    runtrack_local = runtrack;
                    runstack_local = runstack;
                    // Code 2 moves a saved group start back to the stack and undoes the latest
                    // capture; the default case, reached through the 0 pushed first, restores the
                    // start and returns with nothing captured.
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
            // Reached only when at least 28 characters remain and all of them match; a start of 5
            // gives a match ending at 33.
            pos += 28;
            // Group 0 runs from the popped start to pos; the start and a 2 code then go on the
            // track so unwinding can restore it and undo the capture.
            tmp0 = runstack_local[runstackpos_local++];
            runner.Capture(0, tmp0, pos);
            runtrack_local[--runtrackpos_local] = tmp0;
            runtrack_local[--runtrackpos_local] = 2;

            // The input matched.
            runtextpos = pos;
            return;
        }
        /// <summary>
        /// Tests the character where the literal's final 's' would fall, 27 past a candidate start.
        /// Any other character moves the window by GetShift, and an 's' triggers a backward check
        /// of the other 27. Success leaves runtextpos on the literal's first character.
        /// </summary>
        protected override bool FindFirstChar() {

            string runtext = this.runtext;
            int pos = runtextpos;
            int end = runtextend;

            // With runtextpos 0 the first test is index 27; if that holds 'x', the shift of 28
            // makes the next test index 55, skipping starts 1 to 27, each of which would contain
            // that 'x'.
            pos = runtextpos + 27;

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
                    && runtext[--current] == 'y'
                    && runtext[--current] == 'r'
                    && runtext[--current] == 'a'
                    && runtext[--current] == 'r'
                    && runtext[--current] == 'b'
                    && runtext[--current] == 'i'
                    && runtext[--current] == 'L'
                    && runtext[--current] == 'n'
                    && runtext[--current] == 'o'
                    && runtext[--current] == 'i'
                    && runtext[--current] == 't'
                    && runtext[--current] == 'a'
                    && runtext[--current] == 'c'
                    && runtext[--current] == 'i'
                    && runtext[--current] == 'l'
                    && runtext[--current] == 'p'
                    && runtext[--current] == 'p'
                    && runtext[--current] == 'A'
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
            // Worked values: 'e' last appears before the end at index 26, so 27 - 26 = 1; 'I'
            // appears only at index 0, giving 27; a character absent from the literal gets the
            // full length 28.
            switch (ch) {
                case 'A': return 25;
                case 'I': return 27;
                case 'L': return 14;
                case 'S': return 7;
                case 'a': return 10;
                case 'b': return 12;
                case 'c': return 2;
                case 'e': return 1;
                case 'i': return 3;
                case 'l': return 22;
                case 'n': return 15;
                case 'o': return 16;
                case 'p': return 23;
                case 'r': return 5;
                case 't': return 18;
                case 'v': return 4;
                case 'y': return 8;
                default: return 28;
            }
        }

        protected override void InitTrackCount() {
            base.runtrackcount = 3;
        }

    }
    internal class IAAppServicesRxFactory8 : RegexRunnerFactory {
        protected override RegexRunner CreateInstance() {
            return new IAAppServicesRxRunner8();
        }
    }

    public class IAAppServicesRx : Regex {
        public IAAppServicesRx() {
            pattern = "IAApplicationLibraryServices";
            roptions = RegexOptions.None;
            factory = new IAAppServicesRxFactory8();
            capsize = 1;
            InitializeReferences();
        }
    }
}
