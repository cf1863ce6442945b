namespace Talbenor.WML.FindIT.ConstraintServiceDefinition
{
    using Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands;
    using Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands.Oracle;
    using Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration;
    using Talbenor.WML.FindIT.ConstraintServiceDefinition.ConstraintsCache;
    using Talbenor.WML.FindIT.ConstraintServiceDefinition.Logging;
    using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
    using Talbenor.WML.WebServices;
    using ConstraintsGeognosis;
    using Controls.Admin;
    using Labels;
    using Labels.SerializableLabels;
    using Newtonsoft.Json.Linq;
    using Templating;
    using Templating.PageFormatting;
    using Util;
    using Newtonsoft.Json;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Configuration;
    using System.IO;
    using System.Linq;
    using System.Net;
    using System.Text.RegularExpressions;
    using System.Web;
    using System.Web.Services;
    using System.Web.Script.Services;
    using Web.UI.Common.Util;

    /// <summary>
    /// Web methods for performing searches on GeognoSIS constraints using ViewerJS layer selections.
    /// </summary>
    [System.ComponentModel.ToolboxItem(false)]
    [System.Web.Script.Services.ScriptService]
    public class ConstraintService : WebServiceBase
    {
        /// <summary>
        /// The GeognoSIS session factory
        /// </summary>
        private GeognosisSessionFactory m_sessionFactory = null;

        /// <summary>
        /// The constraint service config.
        /// </summary>
        private ConstraintServiceConfig m_serviceConfig = null;

        /// <summary>
        /// The search config.
        /// </summary>
        private MapSearchConfig m_mapSearchConfig = null;

        /// <summary>
        /// The cache for search results.
        /// </summary>
        private IConstraintsCache m_cache = null;

        /// <summary>
        /// The logger for this service.
        /// </summary>
        private ILogger m_logger = null;

        /// <summary>
        /// The factory for constructing commands to save results to a database.
        /// </summary>
        private ISaveResultsFactory m_saveResultsFactory = null;

        /// <summary>
        /// The Constraints service config manager.
        /// </summary>
        private IConfigManager<ConstraintServiceConfig> m_configManager = null;

        /// <summary>
        /// The Map search config manager.
        /// </summary>
        private IConfigManager<MapSearchConfig> m_mapSearchManager;

        /// <summary>
        /// Initializes a new instance of the <see cref="ConstraintService"/> class.
        /// </summary>
        public ConstraintService()
        {
            // The TextResponse message to use if the service is unlicensed.
            this.UnlicencedText = "The 'ConstraintService' web service is unlicenced.";
        }

        /// <summary>
        /// Determines whether this service is licenced.
        /// </summary>
        /// <returns>True if licenced, False otherwise.</returns>
        private bool IsLicenced()
        {
            // FND is for ViewerJS and Add
            return base.IsLicenced("GeognoSIS|Webmap|Add|FND", "9.0");
        }

        /// <summary>
        /// Creates a GeognoSIS session factory based on the given configuration.
        /// </summary>
        /// <returns>A new GeognoSIS session.</returns>
        protected virtual GeognosisSessionFactory GetGeognosisSessionFactory(string mapName)
        {
            if (this.m_sessionFactory == null)
            {
                MapSearchConfig config = this.GetMapSearchConfig(mapName);

                this.m_sessionFactory = new GeognosisSessionFactory(
                    geognosisUrl: config.GeognosisUrl,
                    swdPath: config.ConstraintsSwdPath)
                {
                    TimeoutMilliseconds = config.TimeoutMilliseconds
                };
            }

            return this.m_sessionFactory;
        }

        /// <summary>
        /// Gets the Constraints service configuration.
        /// </summary>
        /// <returns>A <see cref="ConstraintServiceConfig"/>.</returns>
        protected virtual ConstraintServiceConfig GetServiceConfig(string mapName)
        {
            if (this.m_serviceConfig == null)
            {
                // called in the case that this is the first constraint service call or the config has been updated.
                this.m_serviceConfig = this.ConfigManager.GetConfig(mapName);
            }

            return this.m_serviceConfig;
        }

        /// <summary>
        /// Gets the Constraints service configuration.
        /// </summary>
        /// <returns>A <see cref="MapSearchConfig"/>.</returns>
        protected virtual MapSearchConfig GetMapSearchConfig(string mapName)
        {
            if (this.m_mapSearchConfig == null)
            {
                // called in the case that this is the first constraint service call or the config has been updated.
                this.m_mapSearchConfig = this.MapSearchManager.GetConfig(mapName);
            }

            return this.m_mapSearchConfig;
        }

        /// <summary>
        /// Gets the cache of search results.
        /// </summary>
        public IConstraintsCache Cache => this.m_cache ?? (this.m_cache = this.GetCache());

        /// <summary>
        /// Constructs the cache.
        /// </summary>
        /// <returns>The results cache.</returns>
        protected virtual IConstraintsCache GetCache()
        {
            return new SessionConstraintsCache();
        }

        /// <summary>
        /// Gets the service logger.
        /// </summary>
        public ILogger Logger => this.m_logger ?? (this.m_logger = this.GetLogger());

        /// <summary>
        /// Constructs a service logger.
        /// </summary>
        /// <returns>The service logger.</returns>
        protected virtual ILogger GetLogger()
        {
            return new ErrorReporterLogger();
        }

        /// <summary>
        /// Gets the factory for constructing commands to save results to a database.
        /// </summary>
        public ISaveResultsFactory SaveResultsFactory => this.m_saveResultsFactory ?? (this.m_saveResultsFactory = this.GetSaveResultsFactory());

        /// <summary>
        /// Create a factory to construct results save commands.
        /// </summary>
        /// <returns>A <see cref="ISaveResultsFactory"/> containing commands for saving results.</returns>
        protected virtual ISaveResultsFactory GetSaveResultsFactory()
        {
            return new SaveResultsFactory();
        }

        /// <summary>
        /// Gets the service configuration manager.
        /// </summary>
        public IConfigManager<ConstraintServiceConfig> ConfigManager => this.m_configManager ?? (this.m_configManager = this.GetConfigManager());

        public IConfigManager<MapSearchConfig> MapSearchManager => this.m_mapSearchManager ?? (this.m_mapSearchManager = this.GetMapSearchConfigManager());

        /// <summary>
        /// Constructts the config manager.
        /// </summary>
        /// <returns>The constraint service config manager.</returns>
        protected virtual IConfigManager<ConstraintServiceConfig> GetConfigManager()
        {
            return new ConstraintsServiceConfigManager { ConnectionString = ConfigurationManager.ConnectionStrings["ConstraintService"].ConnectionString, Provider = ConfigurationManager.ConnectionStrings["ConstraintService"].ProviderName };
        }

        protected virtual IConfigManager<MapSearchConfig> GetMapSearchConfigManager()
        {
            return new MapSearchConfigManager { ConnectionString = ConfigurationManager.ConnectionStrings["ConstraintService"].ConnectionString, Provider = ConfigurationManager.ConnectionStrings["ConstraintService"].ProviderName };
        }

        /// <summary>
        /// Performs a search on the constraints contents. The search is done according to the given geometry and the search configuration.
        /// </summary>
        /// <param name="geognosisSessionId">The GeognoSIS Session ID.</param>
        /// <param name="wkt">The WKT.</param>
        /// <param name="epsgCode">The WKT's EPSG Code.</param>
        /// <param name="bbox">The bounding box of the geometry.</param>
        /// <param name="mapName">The id of the current map.</param>
        /// <returns>The search results.</returns>
        [WebMethod(EnableSession = true)]
        [ScriptMethod(ResponseFormat = ResponseFormat.Json)]
        public ConstraintSearchResults SearchByGeometryGeoJson(string geognosisSessionId, string geoJson, string wkt, string epsgCode, string bbox, string mapName)
        {
            if (this.IsLicenced())
            {
                try
                {
                    //check session is valid. If not create a new one
                    var sessionId = PingOrCreateSession(geognosisSessionId, mapName);
                    // perform the search.
                    ConstraintSearchResults results = this.SearchByGeometryGeoJsonInternal(sessionId, geoJson, wkt, epsgCode, bbox, mapName);
                    
                    return results;
                }
                catch (Exception ex)
                {
                    this.Logger.LogException("ConstraintsService#SearchByGeometryGeoJson Failure", ex);

                    throw;
                }
            }
            else
            {
                ApplicationException e = new ApplicationException(this.UnlicencedText);
                this.Logger.LogException("ConstraintsService#SearchByGeometryGeoJson unlicenced", e);
                
                throw e;
            }
        }

        /// <summary>
        /// Creates a new GeognoSIS session
        /// </summary>
        /// <param name="mapName">Same name as in the map search config table</param>
        /// <returns>A GeognoSIS session ID.</returns>
        [WebMethod]
        [ScriptMethod(ResponseFormat = ResponseFormat.Json)]
        public string CreateSession(string mapName)
        {
            if (this.IsLicenced())
            {
                return this.GetGeognosisSessionFactory(mapName).CreateSession().SessionId;
            }
            else
            {
                ApplicationException e = new ApplicationException(this.UnlicencedText);
                this.Logger.LogException("ConstraintsService#CreateSession unlicenced", e);
                
                throw e;
            }
        }

        [WebMethod]
        [ScriptMethod(ResponseFormat = ResponseFormat.Json)]
        public string PingOrCreateSession(string sessionId, string mapName)
        {
            if (this.IsLicenced())
            {
                try
                {
                    //Ping the session to ensure it is still alive
                    var session = this.GetGeognosisSessionFactory(mapName).GetSession(sessionId);
                    session.Ping();
                    return session.SessionId;
                }
                catch (WebException ex)
                {
                    HttpWebResponse response = ex.Response as HttpWebResponse;

                    //This can mean that the ping failed so we need to create a session
                    if (response != null && response.StatusCode == HttpStatusCode.NotFound)
                    {
                        try
                        {
                            return CreateSession(mapName);
                        }
                        catch (Exception exc)
                        {
                            this.Logger.LogException("PingOrCreate Ping WebException Failure", ex);
                            this.Logger.LogException("PingOrCreate Create Failure. Unable to create session.", exc);

                            throw;
                        }
                    }
                    else
                    {
                        this.Logger.LogException("Unexpected PingOrCreate Ping WebException Failure", ex);
                        throw;
                    }
                }
                catch (Exception ex)
                {
                    this.Logger.LogException("PingOrCreate non-web failure", ex);

                    throw;
                }
            }
            else
            {
                ApplicationException e = new ApplicationException(this.UnlicencedText);
                this.Logger.LogException("ConstraintsService#PingOrCreateSession unlicenced", e);

                throw e;
            }
        }

        /// <summary>
        /// Given the inputted geometry search constraints for each value.
        /// </summary>
        /// <param name="geognosisSessionId">The GeognoSIS Session ID.</param>
        /// <param name="geoJson">The GeoJSON of the geometry.</param>
        /// <param name="wkt">The WKT of the geometry.</param>
        /// <param name="epsg">The WKT's EPSG Code.</param>
        /// <param name="bbox">The bounding box of the geometry.</param>
        /// <param name="mapName">The id of the current map.</param>
        /// <returns>The ConstraintsSearchResults</returns>
        private ConstraintSearchResults SearchByGeometryGeoJsonInternal(string geognosisSessionId, string geoJson, string wkt, string epsg, string bbox, string mapName)
        {
            var results = this.GetConstraintResults(geognosisSessionId, geoJson, epsg, bbox, mapName);
            results = fixJsonValues(results);
            results.GeometryWkt = wkt;

            this.Cache.SaveResults(results);

            return results;
        }

        /// <summary>
        /// Loops through results and checks if value is inside of a json and strips it away
        /// </summary>
        private ConstraintSearchResults fixJsonValues(ConstraintSearchResults results)
        {
            foreach (var layerAttribute in results.Layers)
            {
                foreach (var featureAttribute in layerAttribute.Features)
                {
                    foreach (var attribute in featureAttribute.Attributes)
                    {
                        if (isJson(attribute.Value))
                        {
                            var parsed = JToken.Parse(attribute.Value) as JObject;
                            var firstProperty = parsed?.First as JProperty;
                            var firstValue = firstProperty?.Value as JValue;
                            if (firstValue?.Value != null)
                            {
                                attribute.Value = firstValue.Value.ToString();
                            }
                        }
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Given an object checks if its type is a json object
        /// </summary>
        private bool isJson(string strInput)
        {
            strInput = strInput.Trim();
            if ((strInput.StartsWith("{") && strInput.EndsWith("}")) || //For object
            (strInput.StartsWith("[") && strInput.EndsWith("]"))) //For array
            {
                try
                {
                    var valueToken = JToken.Parse(strInput);
                    return true;
                }
                catch (Newtonsoft.Json.JsonReaderException jex)
                {
                    //Exception in parsing json
                    return false;
                }
                catch (Exception ex) //some other exception
                {
                    return false;
                }
            }
            else
            {
                return false;
            }

        }
        
        /// <summary>
        /// Saves the attributes search results for a constraint search to the database.
        /// </summary>
        /// <param name="id">The ID of the constraint search to save the results for.</param>
        /// <returns>The id of the inserted constraint polygon in the database or null if nothing was saved.</returns>
        private string SaveResultsInternal(string id, string mapName)
        {
            string id_New = null;

            // get the results
            ConstraintSearchResults results = this.Cache.GetResults(id);

            if (results != null)
            {
                // create the save results command.
                ISaveResultsCommand command = this.GetResultInsertionCommand(mapName);

                // save results.
                id_New = command.Save(results);
                results.PolygonId = id_New;


                // cache results
                this.Cache.SaveResults(results);
            }

            return id_New;
        }

        protected virtual ISaveResultsCommand GetResultInsertionCommand(string mapName)
        {
            // get the config.
            ConstraintServiceConfig config = this.GetServiceConfig(mapName);

            // create the save results command.
            ISaveResultsCommand command = this.SaveResultsFactory.CreateCommand(
                config.DatabaseConnection.ConnectionString,
                config.DatabaseConnection.ProviderName,
                config.SearchesTable,
                config.ConstraintsTable);

            return command;
        }

        /// <summary>
        /// Performs a search of all visible constraints on the given geometry. If the constraint contains disqualifying results these are included within the search.
        /// </summary>
        /// <param name="geognosisSessionId">The GeognoSIS session ID.</param>
        /// <param name="geoJson">The GeoJSON of the geometry.</param>
        /// <param name="epsg">The EPSG code that the given geometry is in.</param>
        /// <param name="bbox">The bounding box of the geometry</param>
        /// <param name="mapName">The id of the current map.</param>
        /// <returns>The constraint search results.</returns>
        private ConstraintSearchResults GetConstraintResults(string geognosisSessionId, string geoJson, string epsg, string bbox, string mapName)
        {
            IConstraintsGeognosisClient geognosisClient = this.GetGeognosisClient(geognosisSessionId, mapName);

            //Create geognosis overlays for the constraints
            IReadOnlyCollection<int> layerIndices = geognosisClient.GetConstraintSearchOverlayIndices();

            ConstraintSearchResults results = geognosisClient.GetConstraintsResultsFromOverlays(layerIndices, geoJson, epsg, bbox);
            return results;
        }

        /// <summary>
        /// Outputs an PDF containing constraint search results.
        /// </summary>
        /// <param name="id">The ID of the search to output the results for.</param>
        /// <param name="mapName">The ID of the current map.</param>
        /// <param name="contextImage">Base64 encoded image of the map</param>
        [WebMethod(EnableSession = true)]
        [ScriptMethod]
        public void GetResultsPdf(string id, string mapName, string contextImage)
        {
            if (this.IsLicenced())
            {
                try
                {
                    // get the results from the cache.
                    ConstraintSearchResults results = this.Cache.GetResults(id);

                    if (results != null)
                    {
                        //Set the context image
                        results.ContextImage = contextImage;
                        // get the config.
                        MapSearchConfig config = this.GetMapSearchConfig(mapName);

                        // save the results to the database, if configured to do so.
                        if (string.IsNullOrEmpty(results.PolygonId) && config.SaveToDB)
                        {
                            results.PolygonId = this.SaveResultsInternal(id, mapName);

                            this.Cache.SaveResults(results);
                        }

                        // generate the PDF.
                        string filename = this.GeneratePdfName(results);
                        byte[] bytes = this.GeneratePdf(results, mapName);

                        HttpResponse httpResponse = HttpContext.Current.Response;

                        // set headers
                        httpResponse.Clear();
                        httpResponse.ContentType = "application/pdf";
                        // download filename 
                        httpResponse.AddHeader("content-disposition", string.Format("attachment;filename=\"{0}\";", filename));

                        File.WriteAllBytes(Path.Combine(this.Server.MapPath("app_data"), filename), bytes);
                        httpResponse.BinaryWrite(bytes);
                        httpResponse.Flush();
                        httpResponse.SuppressContent = true;
                        HttpContext.Current.ApplicationInstance.CompleteRequest();
                    }
                }
                catch (Exception ex)
                {
                    this.Logger.LogException("GetResultsPdf failure.", ex);

                    throw;
                }
            }
            else
            {
                ApplicationException e = new ApplicationException(this.UnlicencedText);
                this.Logger.LogException("ConstraintsService#GetResultsPdf unlicenced", e);
                
                throw e;
            }
        }

        /// <summary>
        /// Attributes that are long and can break the cell value should not be hyperlinked to avoid flicking between the different anchor
        /// representations. To do this, suppress their anchor representation before saving result for PDF generation purposes
        /// </summary>
        /// <param name="results">the result to process</param>
        /// <param name="mapName">The id of the current map.</param>
        /// <returns>The PDF as a byte array.</returns>
        private byte[] GeneratePdf(ConstraintSearchResults results, string mapName)
        {
            MapSearchConfig config = this.GetMapSearchConfig(mapName);
            results = RemoveAnchorTags(results);

            // create the page formatter.
            var pageFormatter = new PageFormatter
            {
                RowHeightCoefficient = config.RowHeightCoefficient,
                PageHeight = config.PageHeight
            };

            // create the constraint template
            ConstraintTemplate constraintTemplate = new ConstraintTemplate(pageFormatter, config.TableTemplateFile)
            {
                // get the front page template.
                FrontTemplate = new FrontPage(TemplateLoader.GetFrontPageTemplate(config.FrontTemplateFile))
            };

            // get the back page template if configured to do so.
            if (!string.IsNullOrEmpty(config.BackTemplateFile))
            {
                constraintTemplate.BackTemplate = new BackPage(
                    TemplateLoader.GetBackPageTemplate(config.BackTemplateFile));
            }

            // get the pdf binary data.
            var stream = constraintTemplate.NewMethodology(results);
            
            return stream.ToArray();
        }

        private ConstraintSearchResults RemoveAnchorTags(ConstraintSearchResults results)
        {
            results.Layers.ForEach(x => x.Features.ForEach(y => y.Attributes.ForEach(z => z.Value = z.Value.Trim().StartsWith("<a") ? this.GetHRefValue(z.Value) : z.Value)));

            return results;
        }

        private string GetHRefValue(string anchor)
        {
            string pattern = @"href=""(.*?)""";

            // Instantiate the regular expression object.
            Match m = Regex.Match(anchor, pattern);

            // Check the match.
            if (m.Success)
            {
                return m.Groups[1].Value;
            }

            return anchor;

        }

        /// <summary>
        /// Creates the file name for the search results PDF, according to the map's filename.prefix.
        /// </summary>
        /// <returns>The PDF output file name.</returns>
        private string GeneratePdfName(ConstraintSearchResults results)
        {
            var labelsFactory = new ConstraintsLabelFactory(new WebResourceStringFetcher("Talbenor.WML.FindIT.Labels"));

            ResultsDialogLabels labels = labelsFactory.GetResultsDialogLabels();

            var prefix = labels.FilePrefix;

            return string.Format("{0}_polygon-{1}.pdf", prefix, results.PolygonId ?? Guid.NewGuid().ToString());
        }

        /// <summary>
        /// Constructs a new geognosis client.
        /// </summary>
        /// <param name="sessionId">The session id.</param>
        /// <param name="mapName">The id of the current map.</param>
        /// <returns>A <see cref="IConstraintsGeognosisClient"/>.</returns>
        protected virtual IConstraintsGeognosisClient GetGeognosisClient(string sessionId, string mapName)
        {
            MapSearchConfig config = this.GetMapSearchConfig(mapName);
            ConstraintServiceConfig servicesetings = this.GetServiceConfig(mapName);

            IConstraintsGeognosisClient geognosisClient = new ConstraintsGeognosisClient
            {
                TimeoutMilliseconds = config.TimeoutMilliseconds,
                SessionId = sessionId,
                ConstraintsPropertyName = servicesetings.ConstraintSearchEnabledProperty,
                GeognosisUrl = config.GeognosisUrl,
                SearchEnabledPredicate = i => i != 0
        };

            return geognosisClient;
        }

        /// <summary>
        /// Gets the search configuration for the given map.
        /// </summary>
        /// <param name="mapName">The id of the current map.</param>
        /// <returns>The attributes search config for the map.</returns>
        [WebMethod(true)]
        public MapSearchConfig GetSearchConfigForAdmin(string mapName)
        {
            return this.GetMapSearchConfig(mapName);
        }

        /// <summary>
        /// Updates the searchconfig table in the geognosis database with the given list of search configs.
        /// </summary>
        /// <param name="mapSearchConfig">The list of search configs to be updated in the searchconfig table.</param>
        /// <returns>The number of rows affected in the searchconfig table or -1 if there is any error.</returns>
        [WebMethod(true)]
        public int UpdateSearchConfig(MapSearchConfig mapSearchConfig, ConstraintServiceConfig serviceConfig)
        {
            int result = -1;
            try
            {
                ConnectionStringSettings connectionSetting = ConfigurationManager.ConnectionStrings["ConstraintService"];

                if (connectionSetting != null)
                {
                    var dbUpdater = new DatabaseUpdater(connectionSetting.ConnectionString, connectionSetting.ProviderName);
                    try
                    {
                        var searchResult = dbUpdater.UpdateMapSearchConfig(mapSearchConfig);
                        var serviceResult = dbUpdater.UpdateServiceConfig(serviceConfig);

                        if (searchResult > 0)
                        {
                            var mapconfigManager = new MapSearchConfigManager();
                            mapconfigManager.SetConfig(mapSearchConfig);
                        }

                        if (serviceResult > 0)
                        {
                            var serviceConfigManager = new ConstraintsServiceConfigManager();
                            serviceConfigManager.SetConfig(serviceConfig);
                        }

                        result = searchResult + serviceResult;
                    }
                    catch (Exception ex)
                    {
                        Talbenor.Util.ErrorReporter.WriteError("TalbenorRoleProvider Initialize", ex, Utilities.GetErrorLogFolder());
                        throw new Exception("Database query error.", ex);
                    }
                }
            }
            catch (Exception ex)
            {
                Talbenor.Util.ErrorReporter.WriteError("TalbenorRoleProvider Initialize", ex, Utilities.GetErrorLogFolder());
                throw new Exception("Database connection error.", ex);
            }

            return result;
        }
    }
}
