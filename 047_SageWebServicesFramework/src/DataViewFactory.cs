/*
 * Builds, once per application domain, a map from data view names to the initiator objects that
 * create those views, and hands out views by name. The private constructor fills the map from two
 * XML module lists: one embedded as a resource, then an optional file under the accounting
 * application's root path. Each module names an assembly in the bin folder and an initiator class,
 * and every view name that initiator lists is registered. GetView looks a name up and lets its
 * initiator build the view; GetAllViewNames copies out the registered names.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
namespace Sage.Web.Services.Framework
{
    public class DataViewFactory
    {
        #region Construction

        /// <summary>
        /// Created when the type is first used. If loading throws, the type initializer fails, and
        /// every later use of Factory throws as well.
        /// </summary>
        private static DataViewFactory _factory = new DataViewFactory();

        private DataViewFactory()
        {
            LoadAvailableViews();
        }

        #endregion

        #region Public Members

        public static DataViewFactory Factory
        {
            get { return _factory; }
        }

        /// <summary>
        /// A null or empty name throws ArgumentNullException. A name that is not registered is
        /// logged and throws ArgumentOutOfRangeException. Lookup is case-sensitive, because the
        /// dictionary uses the default string comparer.
        /// </summary>
        public IDataView GetView(string name)
        {
            try
            {
                Logger.Debug("Entering DataViewFactory::GetView");

                if ( string.IsNullOrEmpty(name)) 
                {
                    throw new ArgumentNullException("name");
                }

                if ( false == _availableViews.ContainsKey(name) )
                {
                    Logger.Error("Unknown view requested: " + name);
                    throw new ArgumentOutOfRangeException("name");
                }

                IInitiateDataView viewInitiator = _availableViews[name];
                if ( null == viewInitiator )
                {
                    Logger.Error("Unable to access initiator for view: " + name);
                    throw new ArgumentOutOfRangeException("name");
                }

                // The name is passed on because one initiator instance is registered under every
                // view it lists, so it must be told which view to build.
                IDataView view = viewInitiator.CreateDataView(name);
                return view;
            }
            finally
            {
                Logger.Debug("Leaving DataViewFactory::GetView");
            }
        }

        public List<string> GetAllViewNames()
        {
             try
            {
                Logger.Debug("Entering DataViewFactory::GetAllViewNames");

                List<string> viewNames = new List<string>();
                // The names are copied into a fresh list, so callers may change it without
                // touching the registered views. Order follows the dictionary and is not sorted.
                viewNames.AddRange( _availableViews.Keys );
                return viewNames;
            }
            finally
            {
                Logger.Debug("Leaving DataViewFactory::GetAllViewNames");
            }
        }

        #endregion

        #region Private Members

        /// <summary>
        /// Used only to find the optional extensions file; the embedded list is found by its
        /// hard-coded resource name instead.
        /// </summary>
        private const string _configFileName = "DataViews.xml";
        private const string _configRTDVFolderName = "SynchronisationExtensions";

        /// <summary>
        /// A dictionary mapping DataView names to the initiators that can create
        /// an instance of that DatView.
        /// </summary>
        private Dictionary<string, IInitiateDataView> _availableViews = new Dictionary<string, IInitiateDataView>();

        private void LoadAvailableViews()
        {
            try
            {
                Logger.Debug("Entering DataViewFactory::LoadAvailableViews");

                XmlDocument configuration = new XmlDocument();
                // Clearing the resolver stops the parser from fetching external DTDs or entities
                // that the document references.
                configuration.XmlResolver = null;

                configuration.LoadXml(FileHelper.ReadFromResource("Sage.Web.Services.Resources", "Sage.Web.Services.Resources.CRM.XML.DataViews.DataViews.xml"));

                XmlElement rootNode = configuration.DocumentElement;
                foreach (XmlNode child in rootNode.ChildNodes)
                {
                    if (child.Name == "Module")
                    {
                        XmlAttribute nameAttribute = child.Attributes["Name"];
                        XmlAttribute initiatorAttribute = child.Attributes["Initiator"];

                        // A Module element missing either attribute is skipped without a log
                        // entry, and elements with other names are ignored.
                        if (null != nameAttribute && null != initiatorAttribute)
                        {
                            // Assembly name plus .dll under the application's bin folder.
                            string assemblyPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bin", nameAttribute.Value + ".dll");
                            string className = initiatorAttribute.Value;

                            System.Reflection.Assembly asm = System.Reflection.Assembly.LoadFile(assemblyPath);
                            IInitiateDataView initiator = (IInitiateDataView)asm.CreateInstance(className);

                            List<string> viewNames = initiator.GetDataViewList();
                            foreach (string viewName in viewNames)
                            {
                                // Dictionary.Add throws on a view name that is already registered,
                                // whether it came from the same module, another module or the
                                // embedded list. That one name aborts the whole load.
                                _availableViews.Add(viewName, initiator);
                            }
                        }
                    }
                }

                string rtdvViewsFilePath = Path.Combine(Sage.Accounting.Application.RootPath, _configRTDVFolderName, _configFileName);
                // The second file is optional; when it is absent, only the embedded modules are
                // registered. Its modules still load from the application's bin folder, not from
                // the extensions folder.
                if ( File.Exists(rtdvViewsFilePath) )
                {
                    configuration = new XmlDocument();
                    configuration.XmlResolver = null;
                    configuration.LoadXml(FileHelper.ReadFromFile(rtdvViewsFilePath));

                    rootNode = configuration.DocumentElement;
                    foreach (XmlNode child in rootNode.ChildNodes)
                    {
                        if (child.Name == "Module")
                        {
                            XmlAttribute nameAttribute = child.Attributes["Name"];
                            XmlAttribute initiatorAttribute = child.Attributes["Initiator"];

                            if (null != nameAttribute && null != initiatorAttribute)
                            {
                                string assemblyPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bin", nameAttribute.Value + ".dll");
                                string className = initiatorAttribute.Value;

                                System.Reflection.Assembly asm = System.Reflection.Assembly.LoadFile(assemblyPath);
                                IInitiateDataView initiator = (IInitiateDataView)asm.CreateInstance(className);

                                List<string> viewNames = initiator.GetDataViewList();
                                foreach (string viewName in viewNames)
                                {
                                    _availableViews.Add(viewName, initiator);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // The failure is logged with only its message and then rethrown, which ends
                // construction of the factory.
                Logger.Error( e.Message );
                throw e;
            }
            finally
            {
                Logger.Debug("Leaving DataViewFactory::LoadAvailableViews");
            }
        }

        #endregion
    }
}
