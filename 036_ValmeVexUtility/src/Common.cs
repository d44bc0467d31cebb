/*
 * Builds a readable error text from the messages of an exception and each inner exception,
 * outermost first and one per line, followed by a header and the outermost stack trace.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace ValmeVex.Utility 
{
    public static class Common
	{
        public static string ExceptionErrorMessage(Exception oException)
		{
			string strMessage = string.Empty;
			// Captured before the loop because the loop walks oException down to null.
			string StackTrace = oException.StackTrace;
			while (oException != null)
			{
				{
					strMessage = strMessage + oException.Message + Environment.NewLine;
				}
				oException = oException.InnerException;
			}

			strMessage = strMessage + Environment.NewLine + Environment.NewLine +  "-------- Stack Trace --------" + Environment.NewLine;
			strMessage = strMessage + StackTrace;

			return strMessage;
		}

    }
}
