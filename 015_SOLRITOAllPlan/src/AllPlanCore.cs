/*
 * Loads a model file, produces its output XML and saves the analysis result, asking its host for
 * decisions through the Requesting event. Load either reuses the last data stored with the file,
 * upgrading its header to the current version format, or builds the output by analysing the model.
 * The analysis model it keeps is what Save writes, so Save depends on an earlier Load. Requests
 * raised by the analysis are passed on to this object's own subscribers.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using SOLRITO.Contracts;
using System.Text.RegularExpressions;
using SOLRITO.AllPlan.Contracts;
using SOLRITO.AllPlan;
using SOLRITO.Project;

namespace SOLRITO.AllPlan
{
    internal class AllPlanCore : IRequesting
    {
        /// <summary>
        /// The model from the last Load; Clear resets it to null.
        /// </summary>
        private AllPlanModel model;
        /// <summary>
        /// Set by Load from the analysis and written out by Save.
        /// </summary>
        private AllPlanModel analysisModel;
        IApplicationService applicationService = null;
        IAllplanUiProvider allplanUiProvider;      
        /// <summary>
        /// Output XML, either taken from stored last data or produced by the analysis.
        /// </summary>
        string outXml = string.Empty;
        string fileName = string.Empty;
        public event IRequesting.RequestingEventHandler Requesting;

        public AllPlanCore(IApplicationService applicationService)
        {
            this.applicationService = applicationService;
            allplanUiProvider = Factories.AllplanUiProviderFactory.GetAllplanUiProvider();
            if (allplanUiProvider != null)
            {
                allplanUiProvider.Initialize("AllplanUiProvider", new List<KeyValuePair<string, object>> { new KeyValuePair<string, object>("IApplicationService", applicationService) });
            }
        }

        public AllPlanModel Model
        {
            get { return model; }
        }
        public string OutXml
        {
            get { return outXml; }
        }
        public void Clear()
        {
            model = null;
            outXml = string.Empty;
        }
        /// <summary>
        /// Builds the header Version element from the entry assembly's version, with a fixed value
        /// when there is no entry assembly.
        /// </summary>
        private string Version()
        {
            if (System.Reflection.Assembly.GetEntryAssembly() != null)
            {
                return "<Version HDB=\"" + System.Reflection.Assembly.GetEntryAssembly().GetName().Version.ToString() + "\"/>";
            }

            return "<Version HDB=\"10.20.0.0\"/>";
        }
        private string GetOutXmlFromLastData(string lastdata)
        {
            XmlDocument xmldoc = new XmlDocument();
            xmldoc.LoadXml(lastdata);
            if (xmldoc.OuterXml.Length > 0)
            {
                bool isThereVersion = false;
                // SelectSingleNode with a plain name only looks at direct children of the root
                // element.
                XmlNode header = xmldoc.DocumentElement.SelectSingleNode("HEADER");
                if (header != null)
                {
                    XmlNode versionXml = header.SelectSingleNode("Version");
                    if (versionXml != null)
                    {
                        Match v1 = Regex.Match(versionXml.Attributes["HDB"]?.Value ?? string.Empty, @"(?<Major>\d{1,})\.(?<Minor>\d{1,})\.(?<Revision>\d{1,})\.(?<Build>\d{1,})");
                        isThereVersion = v1.Success;
                    }
                }
                if (!isThereVersion)
                {
                    HdbFileXmlConverter SolritoFFormxml = new HdbFileXmlConverter();
                    SolritoFFormxml.LoadXml(lastdata);

                    // Replaces the converter's Version element, whose attribute is named value,
                    // with one carrying the HDB attribute, so a later load finds the header
                    // in the current form.
                    lastdata = Regex.Replace(SolritoFFormxml.OuterXml, @"<HEADER><Version value=""[0-9a-zA-Z.?]*"" */>", "<HEADER>" + Version());
                }
            }
            return lastdata;
        }
        public bool Load(string filename)
        {
            // Resets the model and output XML so a failed load leaves no data from the previous
            // file.
            Clear();
            this.fileName = filename;
            AllPlanLoadXML loadXml = new AllPlanLoadXML();
            model = loadXml.Load(filename);
            if (model == null) return false;

            // When the file carries stored last data, the host is asked whether to reuse it
            // instead of running a new analysis.
            if (loadXml.LastData.Length > 0)
            {
                ParameterRequest<YesNoRequest> result = new ParameterRequest<YesNoRequest>(eRequesting.AskToUseLastData.ToString(), YesNoRequest.Yes);
                fireRequesting(this, result);
                if (result.Answer == YesNoRequest.Yes)
                {
                    outXml = GetOutXmlFromLastData(loadXml.LastData);
                }
            }
            if (allplanUiProvider != null)
            {
                allplanUiProvider.Initialize(new KeyValuePair<string, object>("IApplicationService", applicationService));
                allplanUiProvider.Initialize(new KeyValuePair<string, object>("IModel", model));
            }
            AllPlanAnalysis analysis = new AllPlanAnalysis(applicationService);
            // With no reusable output, the analysis has to succeed and produce it, and its
            // requests are forwarded to the host while it runs.
            if (outXml.Length == 0)
            {
                analysis.Requesting += new IRequesting.RequestingEventHandler(allPlanAnalysis_Requesting);
                if (analysis.Analyze(model))
                {
                    outXml = analysis.OutXml;
                }
                else
                {
                    return false;
                }
                analysis.Requesting -= new IRequesting.RequestingEventHandler(allPlanAnalysis_Requesting);
            }
            else
            {
                // Output already came from last data, so the result is ignored here; the analysis
                // still runs so that AnalysisModel is filled in for Save.
                analysis.Analyze(model);
            }

            analysisModel = analysis.AnalysisModel;
            if (allplanUiProvider != null)
            {
                // The window is only offered when a UI provider exists.
                ActionRequest request = new ActionRequest(eRequesting.AllowToShowWindow.ToString());
                fireRequesting(this, request);
            }
            return model != null;
        }
        public bool Save(string filename)
        {
            try
            {
                // A null file name makes the host supply one; cancelling ends the save with false.
                if (filename == null)
                {
                    ObjectParameterRequest<OkCancelRequest> request = new ObjectParameterRequest<OkCancelRequest>(eRequesting.AskToFileName.ToString(), OkCancelRequest.Ok, new KeyValuePair<string, object>("FileName", string.Empty));
                    fireRequesting(this, request);
                    if (request.Answer == OkCancelRequest.Ok)
                    {
                        filename = request.Params["FileName"].ToString();
                    }
                    else
                    {
                        return false;
                    }
                }
                AllPlanSaveXML AllPlanSaveXml = new AllPlanSaveXML(applicationService, analysisModel);
                AllPlanSaveXml.Save(filename);
                return true;
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.Message);
                return false;
            }
        }
        private void fireRequesting(object sender, IRequest request)
        {
            // With no subscribers the request is raised to no one and keeps the state it was
            // created with.
            if (Requesting != null)
            {
                Requesting(sender, new RequestEventArgs(request));
            }
        }
        /// <summary>
        /// Passes analysis requests on to this object's subscribers, with the event args as sender.
        /// </summary>
        private void allPlanAnalysis_Requesting(object sender, RequestEventArgs e)
        {
            fireRequesting(e, e.Request);
        }
    }
}
