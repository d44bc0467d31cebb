using System;
using System.Collections;
using System.Configuration;
using System.Globalization;
using Microsoft.Win32;

namespace Sage.Web.Services.Framework
{
	/// <summary>
	/// Provides configuration value retrieval from mutiple sources and centred error handling for the mistyped configuration key.
	/// </summary>
	public class ConfigurationService
	{
		/// <summary>
		/// Process-wide cache shared by both lookups, guarded by locking its SyncRoot. Entries are
		/// never removed, so config changes after first read are not seen.
		/// </summary>
		private static Hashtable keyValuePairs = new Hashtable();

		/// <summary>
		/// Static method for retrieving configuration values, errors are trapped and handled as exceptions by this layer.
		/// </summary>
		/// <param name="key">The non-empty, non-null key string.</param>
		/// <returns>A non-empty, non-null value associated with the key.</returns>
		public static string GetConfigFileValue( string key )
		{
			// Null and empty keys return empty instead of throwing.
			if (key == null || key == String.Empty)
			{
				return String.Empty;
			}

			string returnValue = String.Empty;

			try
			{
				lock (keyValuePairs.SyncRoot)
				{
					// For consistency and speed the pair will be added to a hashtable first.
					if ( keyValuePairs.ContainsKey( key ) )
					{
						returnValue = keyValuePairs[key].ToString();
					}
					else
					{
						try
						{
							// Retrieve the from the config and store in row
							returnValue = ConfigurationManager.AppSettings[key];
							// Check to see if it is a valid value
							// If so we'll add it to the hashtable
							if (returnValue != null)
							{
								// A found value, even an empty one, is cached for later calls.
								keyValuePairs.Add(key, returnValue);
							}
						}
						catch (Exception ex)
						{
							// Don't throw an exception this may be picked up elsewhere if not found
							Logger.Error("Could not retrieve from config file, Error:", ex);
						}
					}
				}

				// A missing key yields empty and is not cached, so it is looked up again next
				// time.
				return returnValue ?? String.Empty;
			}
			catch (Exception ex)
			{
				Logger.Error("Unable to retrieve the value for the key \"" + key + "\". The exception is:\n\n" + ex.Message, ex);
				throw new ApplicationException("Unable to retrieve the value for the key \"" + key + "\". The exception is:\n\n" + ex.Message, ex);
			}
		}


		/// <summary>
		/// Static method for retrieving configuration values from either the .config file or the registry,
		/// errors are trapped and handled as exceptions by this layer.
		/// </summary>
		/// <param name="key">The non-empty, non-null key string.</param>
		/// <returns>A non-empty, non-null value associated with the key.</returns>
		public static string GetValueFromConfigOrRegistry( string key )
		{
			// Same cache as GetConfigFileValue, so a key cached by either method is returned by
			// both.
			if (key == null || key == String.Empty)
			{
				return String.Empty;
			}

			string returnValue = String.Empty;

			try
			{
				lock (keyValuePairs.SyncRoot)
				{
					// For consistency and speed the pair will be added to a hashtable first.
					if (keyValuePairs.ContainsKey(key))
					{
						returnValue = keyValuePairs[key].ToString();
					}
					else
					{
						// Retrieve the from the config and store in row
						returnValue = ConfigurationManager.AppSettings[key];
						// Check to see if it is a valid value
						// If so we'll add it to the hashtable
						if (returnValue != null && returnValue.Length > 0)
						{
							keyValuePairs.Add(key, returnValue);
						}
						else // The value was not found in the config file, check the registry
						{
							// GetRegistryValue is assumed to return non-null, since Length is read
							// without a check.
							returnValue = RegistryService.GetRegistryValue( @"SOFTWARE\Sage\SageWebServices", key );
							if (returnValue.Length > 0)
							{
								keyValuePairs.Add( key, returnValue );
							}
							else
							{
								Logger.Error("Could not retrieve the value for " + key + " from the config or registry");
							}
						}
					}
				}

				return returnValue ?? String.Empty;
			}
			catch (Exception ex)
			{
				Logger.Error("Unable to retrieve the value for the key \"" + key + "\". The exception is:\n\n" + ex.Message, ex);
				throw new ApplicationException( "Unable to retrieve the value for the key \"" + key + "\". The exception is:\n\n" + ex.Message, ex );
			}
		}


		/// <summary>
		/// <p>Retrieves the configuration item with the specified key as an <c>int</c>.
		/// An Exception will be thrown if the value does not exist or cannot be parsed as an int.</p>
		/// <p>Items are may be stored either in the applications .config file as:</p>
		/// <code>
		/// &lt;add key="MyConfigurationItem" value="12345" /&gt;
		/// </code>
		/// <p>or in the Windows Registry under the \"HKLM\\SOFTWARE\\Sage\\SageWebServices\" branch</p>
		/// </summary>
		/// <param name="key">The non-null key for the configuration item to retrieve.</param>
		/// <returns>The configuration item requested as an <c>int</c>.</returns>
		/// <exception cref="ApplicationException">If the configuration item is not available or cannot be parsed into an <c>int</c>.</exception>
		public static int GetInt( string key )
		{
			// GetValue throws when the key is missing or blank, before any parse is attempted.
			string retrievedValue = GetValue( key );
			try
			{
				// Invariant culture, so "12345" parses the same on every machine locale.
				return int.Parse(retrievedValue, CultureInfo.InvariantCulture);
			}
			catch
			{
				Logger.Error(string.Format("The requested configuration item \"{0}\" could not be parsed as an INT. The value returned from configuration was \"{1}\".", key, retrievedValue));
				throw new ApplicationException(
					string.Format("The requested configuration item \"{0}\" could not be parsed as an INT. The value returned from configuration was \"{1}\".", key, retrievedValue) );
			}
		}

		/// <summary>
		/// <p>Retrieves the configuration item with the specified key as a <c>string</c>.
		/// An Exception will be thrown if the value does not exist.</p>
		/// <p>Items are may be stored either in the applications .config file as:</p>
		/// <code>
		/// &lt;add key="MyConfigurationItem" value="Hello World!" /&gt;
		/// </code>
		/// <p>or in the Windows Registry under the \"HKLM\\SOFTWARE\\Sage\\SageWebServices\" branch</p>
		/// </summary>
		/// <param name="key">The non-null key for the configuration item to retrieve.</param>
		/// <returns>The configuration item requested as a <c>string</c>.</returns>
		/// <exception cref="ApplicationException">If the configuration item is not available.</exception>
		public static string GetString( string key )
		{
			return GetValue( key );
		}

		/// <summary>
		/// <p>Retrieves the configuration item with the specified key as a <c>bool</c>.
		/// An Exception will be thrown if the value does not exist or cannot be parsed as a bool.</p>
		/// <p>Items are may be stored either in the applications .config file as:</p>
		/// <code>
		/// &lt;add key="MyConfigurationItem" value="true" /&gt;
		/// </code>
		/// <p>or in the Windows Registry under the \"HKLM\\SOFTWARE\\Sage\\SageWebServices\" branch</p>
		/// </summary>
		/// <param name="key">The non-null key for the configuration item to retrieve.</param>
		/// <returns>The configuration item requested as a <c>bool</c>.</returns>
		/// <exception cref="ApplicationException">If the configuration item is not available or cannot be parsed as a <c>bool</c>.</exception>
		public static bool GetBoolean( string key )
		{
			string retrievedValue = GetValue( key );
			try
			{
				// bool.Parse accepts only "True" or "False" in any letter case, with surrounding
				// whitespace allowed.
				return bool.Parse(retrievedValue);
			}
			catch
			{
				throw new ApplicationException( "The requested configuration item \"" + key + "\" could not be parsed as an BOOLEAN. The value returned from configuration was \"" + retrievedValue + "\"." );
			}
		}

		/// <summary>
		/// <p>Retrieves the configuration item with the specified key as a <c>double</c>.
		/// An Exception will be thrown if the value does not exist or cannot be parsed as a double.</p>
		/// <p>Items are may be stored either in the applications .config file as:</p>
		/// <code>
		/// &lt;add key="MyConfigurationItem" value="12.45" /&gt;
		/// </code>
		/// <p>or in the Windows Registry under the \"HKLM\\SOFTWARE\\Sage\\SageWebServices\" branch</p>
		/// </summary>
		/// <param name="key">The non-null key for the configuration item to retrieve.</param>
		/// <returns>The configuration item requested as a <c>double</c>.</returns>
		/// <exception cref="ApplicationException">If the configuration item is not available or cannot be parsed as a <c>double</c>.</exception>
		public static double GetDouble( string key )
		{
			string retrievedValue = GetValue( key );
			try
			{
				// Invariant culture, so the decimal separator must be "." as in "12.45".
				return double.Parse(retrievedValue, CultureInfo.InvariantCulture);
			}
			catch
			{
				throw new ApplicationException( "The requested configuration item \"" + key + "\" could not be parsed as an DOUBLE. The value returned from configuration was \"" + retrievedValue + "\"." );
			}
		}

		/// <summary>
		/// Shared by the typed getters; both a missing value and a whitespace-only value count as
		/// absent.
		/// </summary>
		private static string GetValue( string key )
		{
			// Validate input.
			if (key == null || key.Length < 1)
			{
				// The key itself is passed as the parameter name, so the exception carries no
				// useful name.
				throw new ArgumentNullException(key);
			}

			string retrievedValue = GetValueFromConfigOrRegistry( key );

			// Validate result retrieved from configuration.
			if( retrievedValue == null )
			{
				throw new ApplicationException( "The requested configuration item \"" + key + "\" does not exist." );
			}
			if( retrievedValue.Trim().Length < 1 )
			{
				throw new ApplicationException( "The requested configuration item \"" + key + "\" does not exist." );
			}

			return retrievedValue;
		}
	}
}
