using Sage.Common.DataAccess;
using Sage.ObjectStore;

namespace Sage.Web.Services.DataViews
{
	/// <summary>
	/// Base for the analysis code views of a trader table; a subclass declares the table and maps
	/// these protected fields with MetaDataField attributes on its overrides.
	/// </summary>
	public abstract class TraderAnalysisCodesView : View
	{
		/// <summary>
		/// Describes the analysis heading's name.
		/// </summary>
		protected Field _oAnalysisHeadingName;

		/// <summary>
		/// Describes the analysis value's name.
		/// </summary>
		protected Field _oAnalysisValueName;

		/// <summary>
		/// Name of the analysis heading.
		/// </summary>
		public virtual string AnalysisHeadingName
		{
			get { return _oAnalysisHeadingName.GetString(); }
		}

		/// <summary>
		/// Name of the analysis value under the heading.
		/// </summary>
		public virtual string AnalysisValueName
		{
			get { return _oAnalysisValueName.GetString(); }
		}
	}
}
