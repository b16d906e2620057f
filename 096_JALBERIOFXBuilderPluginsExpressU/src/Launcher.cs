using System;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.FXBuilder.Plugins.Express.UI.Workflow;
using System.Windows.Forms;
using JALBERIO.Common;

using JALBERIO.Utilities.Xml;
using System.Xml;

namespace JALBERIO.FXBuilder.Plugins.Express.UI
{
    //this class use to New submitter(connect to Server-Wizard through it)
    public class Launcher
    {
        const string XML_RESULT_NODE = "Result";
        const string XML_EXPRESSRESULTS_NODE = "ExpressResults";
        const string XML_ATTR_OPERATION_STATUS = "OperationStatus";
        const string XML_ATTR_APDFILENAME = "TargetApdFileName";
        const string XML_ATTR_OUTPUTPATH = "OutputPath";
        const string XML_ATTR_REQPROTOCOLSUPPORTFILE  = "ReqProtocolSupportFile";
        const string XML_ATTR_REQPROTOCOLDOC = "ReqProtocolDoc";
        const string XML_ATTR_REQHWIODOC = "ReqHWIODoc";
        const string XML_ATTR_REQCOMPLETEDOC = "ReqCompleteDoc";

        //save the result of the workflow
        IWorkflowResult _workFlowResult;

        /// <summary>
        /// check the framework(context related to database useing by wizard)
        /// </summary>
        /// <param name="dbPAth"></param>
        /// <returns></returns>
        public bool InizializeFramework(string dbPAth)
        {
            bool ok = false;

            try
            {
                //create the framework connecting to the database
                DBConnections.CreateInstance(dbPAth, true);
                // ok is set only after CreateInstance returns, so any failure inside it leaves the
                // method returning false.
                ok = true;
            }
            catch (FrameworkNotInizializedException ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message, "FrameworkNotInizializedException",
                System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                ok = false;
            }

            return ok;
        }
      
        /// <summary>
        /// launch the wizard workflow
        /// </summary>
        /// <param name="templateFilePath"></param>
        /// <param name="skinFile"></param>
        /// <param name="pathDB"></param>
        /// <param name="logRequired"></param>
        /// <param name="UoMSystem"></param>
        /// <returns></returns>
        public int Show(string templateFilePath, string skinFile, string pathDB, bool logRequired, string UoMSystem, string outputPath, string apdToSync)
        {
            // When the database cannot be opened, the wizard never runs and _workFlowResult keeps
            // its earlier value, which is null on a new Launcher.
            if (InizializeFramework(pathDB))
            {
                try
                {
                    //execute using wizard(send the data to Server-wizard the utlity of WorkflowLauncher)
                    WorkflowLauncher wizard = new WorkflowLauncher();
                    wizard.LaunchWorkflow(templateFilePath, skinFile, UoMSystem, outputPath, apdToSync);
                    //result from the wizard
                    _workFlowResult = wizard.GetResult();
                }
                catch (Exception ex)
                {
                    // Every workflow failure is rethrown wrapped, with the cause kept as the inner
                    // exception.
                    throw new ApplicationException("Error in workflow.....", ex);
                }
            }
            // The return value is always 0, whatever the outcome; read WorkFlowResult for the real
            // status.
            return 0;
        }

        public string WorkFlowResult()
        {
            // Call this after Show; with a null result the marshalling fails and an empty string
            // is returned.
            return _marshallResult(_workFlowResult);
        }

        /// <summary>
        /// Mashall the result of the workflow
        /// </summary>
        /// <param name="res"></param>
        /// <returns></returns>
        private string _marshallResult(IWorkflowResult res)
        {
            string result = string.Empty;

            try
            {
                XmlDocument oDoc = new XmlDocument();
                XmlProcessingInstruction procInstruction = oDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='UTF-8'");
                oDoc.AppendChild(procInstruction);
                
                XmlElement oResultsRoot = XmlUtility.AddRoot(oDoc, XML_EXPRESSRESULTS_NODE);
                XmlElement wfNode = oDoc.CreateElement(XML_RESULT_NODE);
                // The status enum is written as its integer value, for example "0" rather than the
                // member name.
                XmlUtility.AddAttribute(oDoc, wfNode, XML_ATTR_OPERATION_STATUS, ((int)res.Status).ToString());
                XmlUtility.AddAttribute(oDoc, wfNode, XML_ATTR_APDFILENAME, res.ApdFileName);
                
                // Only Status and ApdFileName are written; the other attribute names declared
                // above are never used here.
                XmlUtility.AppendNode(oDoc, oResultsRoot, wfNode);
                
                result = oDoc.OuterXml;
            }
            catch (Exception)
            {
                result = string.Empty;
            }

            return result;
        }
    }
}
