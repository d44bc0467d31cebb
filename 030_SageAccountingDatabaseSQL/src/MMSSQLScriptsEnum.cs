/*
 * Names the SQL scripts for building a database; each member's FileName attribute gives its script
 * name and its UserDescription attribute gives the progress text shown to the user.
 */
using Sage.MMSAdmin.DBEngine.SQL;

namespace Sage.Accounting.Database.SQL
{
		/// <summary>
		/// Members have no explicit values, so declaration order sets them: sqldefinition is 0 and
		/// UpdateDateTimeTriggers is 12, and inserting or reordering members shifts every later
		/// value.
		/// </summary>
		public enum MMSSQLScriptsEnum
		{
				/// <summary>
				/// The file names here contain spaces that the member names lack, so the script
				/// name must come from the attribute rather than the member name.
				/// </summary>
				[FileName("sql definition")]
				[UserDescription("Building Database Schema...")]
				sqldefinition,

				[FileName("insert statements")]
				[UserDescription("Inserting Default Data...")]
				insertstatements,

				[FileName("InsertSetupPeriods")]
				[UserDescription("Inserting Periods...")]
				InsertSetupPeriods,

				[FileName("InsertSetupTaxPeriods")]
				[UserDescription("Inserting Tax Periods...")]
				InsertSetupTaxPeriods,

				[FileName("InsertSYSTaxRate")]
				[UserDescription("Inserting Default Tax Rates...")]
				InsertSYSTaxRate,

				[FileName("InsertCounter")]
				[UserDescription("Inserting Counters...")]
				InsertCounter,

				[FileName("InsertSettings")]
				[UserDescription("Inserting Default Settings...")]
				InsertSettings,

				[FileName("InsertSYSCurrency")]
				[UserDescription("Inserting Default Currencies...")]
				InsertSYSCurrency,

				[FileName("InsertCompany")]
				[UserDescription("Inserting Default Company Information...")]
				InsertCompany,

				[FileName("updatebuild43onwards")]
				[UserDescription("Updating script 43...")]
				updatebuild43onwards,

				[FileName("InsertFinancialYears")]
				[UserDescription("Configuring Financial Years...")]
				InsertFinancialYears,

				[FileName("InsertNLBudgets")]
				[UserDescription("Inserting Default Nominal Budgets...")]
				InsertNLBudgets,

				[FileName("UpdateDateTimeTriggers")]
				[UserDescription("Updating Triggers...")]
				UpdateDateTimeTriggers

		}
}
