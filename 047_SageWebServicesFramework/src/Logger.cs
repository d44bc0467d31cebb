using System;
using log4net;

namespace Sage.Web.Services.Framework
{
	/// <summary>
	/// Static facade over log4net; every call resolves the named logger "ApplicationLog", so
	/// appenders must be configured for that name or output is dropped.
	/// </summary>
	public class Logger
	{
		/// <summary>
		/// Get a log4net logger instance that has been configured to log to the CRM Web Service component's log file.
		/// </summary>
		/// <returns>A configured log4net logger instance.</returns>
		public static ILog GetLogger()
		{
			// log4net caches loggers by name, so fetching it per call returns the same instance
			// rather than building a new one.
			return LogManager.GetLogger("ApplicationLog");
		}

		/// <summary>
		/// Log a message at the DEBUG level
		/// </summary>
		public static void Debug( string message )
		{
			GetLogger().Debug(message);
		}

		/// <summary>
		/// Log a message at the DEBUG level along with an exception
		/// </summary>
		public static void Debug( string message, Exception exception )
		{
			GetLogger().Debug(message,exception);
		}

		/// <summary>
		/// Log a message at the ERROR level
		/// </summary>
		public static void Error( string message )
		{
			GetLogger().Error(message);
		}

		/// <summary>
		/// Log a message at the ERROR level along with an exception
		/// </summary>
		public static void Error( string message, Exception exception )
		{
			GetLogger().Error( message, exception );
		}

		/// <summary>
		/// Log a message at the FATAL level
		/// </summary>
		public static void Fatal( string message )
		{
			GetLogger().Fatal(message);
		}

		/// <summary>
		/// Log a message at the FATAL level along with an exception
		/// </summary>
		public static void Fatal( string message, Exception exception )
		{
			GetLogger().Fatal( message, exception );
		}

		/// <summary>
		/// Log a message at the WARN level
		/// </summary>
		public static void Warn( string message )
		{
			GetLogger().Warn(message);
		}

		/// <summary>
		/// Log a message at the WARN level along with an exception
		/// </summary>
		public static void Warn( string message, Exception exception )
		{
			GetLogger().Warn( message, exception );
		}
	}
}
