/*
 * Five Regex subclasses each pair a hand-written runner for one fixed pattern with a factory that
 * creates that runner. Each public constructor sets the pattern text, the options, the factory and
 * the capture-group count, then calls InitializeReferences. During a match the base calls
 * FindFirstChar to move runtextpos to a candidate start, then calls Go to try the match there. Go
 * records groups with Capture and moves runtextpos past the match, or it leaves runtextpos at the
 * start with no capture when the text does not fit. No runner backtracks: each digit run is taken
 * greedily and then checked once for its terminator.
 */
using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace IAEngine.IAEngineRx
{
	internal class IAPortRxRunner10: RegexRunner {
		/// <summary>
		/// Regex character-class string passed to CharInClass to decide which characters belong to
		/// the number part of the match.
		/// </summary>
		private const string DigitClass = "\x00\x00\x01\t";

		protected override void Go() {
			string runtext_local = runtext;
			int end = runtextend;
			int start = runtextpos;
			int temppos = start;

			// Example: in "host:8080/x", FindFirstChar stops at 4 and the colon is consumed. The
			// digit loop then runs from 5 to 9 and finds '/' at 9, so group 1 is [4,5), group 2 is
			// [5,9), group 3 is [9,10), group 0 is [4,10), and runtextpos becomes 10.
			if (temppos < end && runtext_local[temppos] == ':') {
				temppos++;
				int digitsStart = temppos;
				while (temppos < end && RegexRunner.CharInClass(runtext_local[temppos], DigitClass)) {
					temppos++;
				}
				// The digit run must be non-empty and be followed directly by '/', so both ":/"
				// and a trailing ":80" at the end of the text fail.
				if (temppos > digitsStart && temppos < end && runtext_local[temppos] == '/') {
					// Groups 1 to 3 mirror the three parenthesized parts of the pattern, and group
					// 0 spans the whole match, which is why capsize is 4.
					Capture(1, start, digitsStart);
					Capture(2, digitsStart, temppos);
					Capture(3, temppos, temppos + 1);
					Capture(0, start, temppos + 1);
					runtextpos = temppos + 1;
					return;
				}
			}

			// With no capture recorded, restoring the start position reports that nothing matched
			// at this candidate.
			runtextpos = start;
		}

		protected override bool FindFirstChar() {
			int end = runtextend;
			// Every match begins with ':', so an ordinal IndexOf over the remaining range finds
			// the next candidate. A colon that is not followed by digits and a slash is rejected
			// afterwards by Go.
			int found = runtext.IndexOf(':', runtextpos, end - runtextpos);
			if (found >= 0) {
				runtextpos = found;
				return true;
			}
			// Parking at runtextend and returning false tells the base that no candidate is left.
			runtextpos = runtextend;
			return false;
		}

		protected override void InitTrackCount() {
			base.runtrackcount = 10;
		}

	} // end of class: IAPortRxRunner10
	
	/// <summary>
	/// Handed to the Regex base as its factory, which calls CreateInstance whenever it needs a
	/// runner.
	/// </summary>
	internal class IAPortRxFactory10: RegexRunnerFactory {

		protected override RegexRunner CreateInstance() {
			return new IAPortRxRunner10();
		}

	} // end of class: IAPortRxFactory10
	
	/// <summary>
	/// Summary description for IAPortRx.
	/// </summary>
	public class IAPortRx: Regex {
	
		public IAPortRx() {
			pattern = "(:)(\\d+)(/)";
			roptions = RegexOptions.None;
			factory = new IAPortRxFactory10();
			capsize = 4;
			InitializeReferences();
		}

	} // end of class: IAPortRx


	internal class IATcpRxRunner11: RegexRunner {
		/// <summary>
		/// Callers must ensure three characters remain from pos. Lowering each character with the
		/// current culture is how case-insensitive matching is done here, so "TCP" and "Tcp" both
		/// match.
		/// </summary>
		private static bool IsTcpAt(string text, int pos) {
			return Char.ToLower(text[pos], CultureInfo.CurrentCulture) == 't'
				&& Char.ToLower(text[pos + 1], CultureInfo.CurrentCulture) == 'c'
				&& Char.ToLower(text[pos + 2], CultureInfo.CurrentCulture) == 'p';
		}

		protected override void Go() {
			string runtext_local = runtext;
			int end = runtextend;
			int temppos = runtextpos;

			// The length check comes first so that IsTcpAt never reads past runtextend.
			if (3 <= end - temppos && IsTcpAt(runtext_local, temppos)) {
				Capture(0, temppos, temppos + 3);
				runtextpos = temppos + 3;
				return;
			}

			runtextpos = temppos;
		}

		protected override bool FindFirstChar() {
			string runtext_local = runtext;
			int end = runtextend;
			// Slides one position at a time while at least three characters remain, so a match
			// that ends exactly at runtextend is still found.
			for (int temppos = runtextpos; 3 <= end - temppos; temppos++) {
				if (IsTcpAt(runtext_local, temppos)) {
					runtextpos = temppos;
					return true;
				}
			}
			runtextpos = runtextend;
			return false;
		}

		protected override void InitTrackCount() {
			base.runtrackcount = 3;
		}

	} // end of class: IATcpRxRunner11
	
	internal class IATcpRxFactory11: RegexRunnerFactory {

		protected override RegexRunner CreateInstance() {
			return new IATcpRxRunner11();
		}

	} // end of class: IATcpRxFactory11
	
	/// <summary>
	/// Summary description for IATcpRx.
	/// </summary>
	public class IATcpRx: Regex {
	
		public IATcpRx() {
			pattern = "tcp";
			roptions = RegexOptions.IgnoreCase;
			factory = new IATcpRxFactory11();
			// Only group 0 exists because the pattern has no parentheses.
			capsize = 1;
			InitializeReferences();
		}

	} // end of class: IATcpRx


	internal class IAHttpRxRunner12: RegexRunner {
		private static bool IsHttpAt(string text, int pos) {
			return Char.ToLower(text[pos], CultureInfo.CurrentCulture) == 'h'
				&& Char.ToLower(text[pos + 1], CultureInfo.CurrentCulture) == 't'
				&& Char.ToLower(text[pos + 2], CultureInfo.CurrentCulture) == 't'
				&& Char.ToLower(text[pos + 3], CultureInfo.CurrentCulture) == 'p';
		}

		protected override void Go() {
			string runtext_local = runtext;
			int end = runtextend;
			int temppos = runtextpos;

			// Same shape as the tcp runner but with four characters. The length test guards the
			// reads at pos+1 through pos+3 inside IsHttpAt.
			if (4 <= end - temppos && IsHttpAt(runtext_local, temppos)) {
				Capture(0, temppos, temppos + 4);
				runtextpos = temppos + 4;
				return;
			}

			runtextpos = temppos;
		}

		protected override bool FindFirstChar() {
			string runtext_local = runtext;
			int end = runtextend;
			// Stops once fewer than four characters remain, since no match can start there.
			for (int temppos = runtextpos; 4 <= end - temppos; temppos++) {
				if (IsHttpAt(runtext_local, temppos)) {
					runtextpos = temppos;
					return true;
				}
			}
			runtextpos = runtextend;
			return false;
		}

		protected override void InitTrackCount() {
			base.runtrackcount = 3;
		}

	} // end of class: IAHttpRxRunner12
	
	internal class IAHttpRxFactory12: RegexRunnerFactory {

		protected override RegexRunner CreateInstance() {
			return new IAHttpRxRunner12();
		}

	} // end of class: IAHttpRxFactory12
	
	/// <summary>
	/// Summary description for IAHttpRx.
	/// </summary>
	public class IAHttpRx: Regex {
	
		public IAHttpRx() {
			pattern = "http";
			roptions = RegexOptions.IgnoreCase;
			factory = new IAHttpRxFactory12();
			capsize = 1;
			InitializeReferences();
		}

	} // end of class: IAHttpRx


	internal class IAGotoCodeRxRunner13: RegexRunner {
		private const string DigitClass = "\x00\x00\x01\t";
		private const string Prefix = "--CODE--";

		protected override void Go() {
			string runtext_local = runtext;
			int end = runtextend;
			int start = runtextpos;
			int temppos = start;

			// The prefix is compared ordinally and case-sensitively. Example: "--CODE--42--"
			// passes the 8-character prefix, and the digits then fill [8,10). Dashes at 10 and 11
			// give group 1 as "42" and group 0 as [0,12).
			if (8 <= end - temppos && String.CompareOrdinal(runtext_local, temppos, Prefix, 0, 8) == 0) {
				temppos += 8;
				int digitsStart = temppos;
				while (temppos < end && RegexRunner.CharInClass(runtext_local[temppos], DigitClass)) {
					temppos++;
				}
				// Both closing dashes must fit before end. An empty digit run, a single dash, or a
				// dash at the very end all fail the match.
				if (temppos > digitsStart && 2 <= end - temppos && runtext_local[temppos] == '-' && runtext_local[temppos + 1] == '-') {
					Capture(1, digitsStart, temppos);
					Capture(0, start, temppos + 2);
					runtextpos = temppos + 2;
					return;
				}
			}

			runtextpos = start;
		}

		protected override bool FindFirstChar() {
			int end = runtextend;
			// Searching for the whole prefix, rather than only its first dash, skips stray '-'
			// characters that cannot start a match.
			int found = runtext.IndexOf(Prefix, runtextpos, end - runtextpos, StringComparison.Ordinal);
			if (found >= 0) {
				runtextpos = found;
				return true;
			}
			runtextpos = runtextend;
			return false;
		}

		protected override void InitTrackCount() {
			base.runtrackcount = 6;
		}

	} // end of class: IAGotoCodeRxRunner13
	
	internal class IAGotoCodeRxFactory13: RegexRunnerFactory {

		protected override RegexRunner CreateInstance() {
			return new IAGotoCodeRxRunner13();
		}

	} // end of class: IAGotoCodeRxFactory13
	
	/// <summary>
	/// Summary description for IAGotoCodeRx.
	/// </summary>
	public class IAGotoCodeRx: Regex {
	
		public IAGotoCodeRx() {
			pattern = "--CODE--(\\d+)--";
			roptions = RegexOptions.None;
			factory = new IAGotoCodeRxFactory13();
			capsize = 2;
			InitializeReferences();
		}

	} // end of class: IAGotoCodeRx


	/// <summary>
	/// Differs from IAGotoCodeRxRunner13 only in Prefix. Group 1 holds the digits between
	/// "--DUMP--" and the closing "--", and group 0 holds the whole marker.
	/// </summary>
	internal class IAHereCodeRxRunner14: RegexRunner {
		private const string DigitClass = "\x00\x00\x01\t";
		private const string Prefix = "--DUMP--";

		protected override void Go() {
			string runtext_local = runtext;
			int end = runtextend;
			int start = runtextpos;
			int temppos = start;

			// A prefix that matches but is followed by no digits or by one closing dash falls
			// through to the reset below.
			if (8 <= end - temppos && String.CompareOrdinal(runtext_local, temppos, Prefix, 0, 8) == 0) {
				temppos += 8;
				int digitsStart = temppos;
				while (temppos < end && RegexRunner.CharInClass(runtext_local[temppos], DigitClass)) {
					temppos++;
				}
				if (temppos > digitsStart && 2 <= end - temppos && runtext_local[temppos] == '-' && runtext_local[temppos + 1] == '-') {
					Capture(1, digitsStart, temppos);
					Capture(0, start, temppos + 2);
					runtextpos = temppos + 2;
					return;
				}
			}

			runtextpos = start;
		}

		protected override bool FindFirstChar() {
			int end = runtextend;
			int found = runtext.IndexOf(Prefix, runtextpos, end - runtextpos, StringComparison.Ordinal);
			if (found >= 0) {
				runtextpos = found;
				return true;
			}
			runtextpos = runtextend;
			return false;
		}

		protected override void InitTrackCount() {
			base.runtrackcount = 6;
		}

	} // end of class: IAHereCodeRxRunner14
	
	internal class IAHereCodeRxFactory14: RegexRunnerFactory {

		protected override RegexRunner CreateInstance() {
			return new IAHereCodeRxRunner14();
		}

	} // end of class: IAHereCodeRxFactory14
	
	/// <summary>
	/// Summary description for IAHereCodeRx.
	/// </summary>
	public class IAHereCodeRx: Regex {
	
		public IAHereCodeRx() {
			pattern = "--DUMP--(\\d+)--";
			roptions = RegexOptions.None;
			factory = new IAHereCodeRxFactory14();
			capsize = 2;
			InitializeReferences();
		}

	} // end of class: IAHereCodeRx

} // end of namespace: IAEngine.IAEngineRx
