/*
 * Runs the express workflow. Each step's Commit and RollBack events are routed to a controller
 * chosen by the step's type, and finishing the workflow compiles the application template and
 * saves it to the candidate file. Controllers are built before the events are wired. Every step
 * must be an IConfigurableMethodStep whose StepType has a controller, or construction throws.
 * Before saving, details of the original permanent items are added to the template XML, graphics
 * are aligned by a calibrator, and mechanical-selector items get a one-entry enum type override.
 * Any error is shown in a message box and reported as failure.
 */
#region Using directives

using System;
using System.Collections.Generic;

using JALBERIO.Utilities.Workflows;
using JALBERIO.Common.Macro;
using JALBERIO.FX.Common;
using JALBERIO.FX.Applications;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.Common.Displays;

using JALBERIO.Common.Devices;
using System.Windows.Forms;

using JALBERIO.FXBuilder.Plugins.Express.Server.StepControllers;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.FX.Applications.Data;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Application;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Generics;
using JALBERIO.Common.Conditions;
using JALBERIO.Common.Items;
using System.Xml;

#endregion

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    /// <summary>
    /// The ExpressPresenter
    /// </summary>
    public class ExpressWorkflowPresenter : WorkflowManager<ExpressContext>
    {
        #region Fields (1) 

        private IWorkflowResult m_Result;
        private Dictionary<eStepType, StepController> m_StepControllersMap;

        #endregion Fields 

        #region Constructors (1) 

        /// <summary>
        /// Initializes a new instance of the <see cref="ExpressWorkflowPresenter"/> class.
        /// </summary>
        /// <param name="oContainer">The container.</param>
        /// <param name="oSteps">The steps.</param>
        /// <param name="oModel">The model.</param>
        public ExpressWorkflowPresenter(IWorkflowContainer<ExpressContext> oContainer, List<IStep<ExpressContext>> oSteps, ExpressContext oModel)
            : base(oContainer, oSteps, oModel)
        {
            // Must come first, because the event handlers look up controllers in the map this
            // fills.
            InitializeControllersMap();

            WireupStepsEvents();
        }

        #endregion Constructors 

        #region Private methods (6) 

        private void WireupStepsEvents()
        {
            // The typed foreach casts each step, so any step that is not an
            // IConfigurableMethodStep throws InvalidCastException here.
            foreach (IConfigurableMethodStep cfmStep in m_steps)
            {
                cfmStep.Commit += new EventHandler<CfmEventArgs>(cfmStep_Commit);
                cfmStep.RollBack += new EventHandler<CfmEventArgs>(cfmStep_RollBack);
            }
        }

        private void InitializeControllersMap()
        {
            m_StepControllersMap = new Dictionary<eStepType, StepController>();

            //configure
            m_StepControllersMap.Add(eStepType.Configure, new ConfigureStepController(m_currentModelState, null));

            //configure with skin
            m_StepControllersMap.Add(eStepType.ConfigureWithSkin, new ConfigureStepController(m_currentModelState, null));

            //Interface
            m_StepControllersMap.Add(eStepType.Interface, new InterfaceStepController(m_currentModelState, null));

            //Hardware Type
            m_StepControllersMap.Add(eStepType.TragetDevice, new TargetDeviceController(m_currentModelState, null));

            //HW Configuration
            m_StepControllersMap.Add(eStepType.HwConfiguration, new HwConfigurationController(m_currentModelState, null));

            //Generate Application
            m_StepControllersMap.Add(eStepType.GenerateApplication, new GenerateApplicationController(m_currentModelState, null));

            // A step that is not an IWorkflowProgressHandler hands null to its controller.
            IWorkflowProgressHandler progressHandler;

            foreach (IConfigurableMethodStep cfmStep in m_steps)
            {
                progressHandler = cfmStep as IWorkflowProgressHandler;
                // The Dictionary indexer throws KeyNotFoundException for a step type with no
                // controller above, so adding a step type needs a matching entry.
                m_StepControllersMap[cfmStep.StepType].SetProgressHandler(progressHandler);
            }
        }

        private void cfmStep_RollBack(object sender, CfmEventArgs e)
        {
            IConfigurableMethodStep cfmStep = sender as IConfigurableMethodStep;            
            // The controller's answer goes back to the step through ActionDone. A sender that is
            // not an IConfigurableMethodStep makes cfmStep null and makes this line throw.
            e.ActionDone = m_StepControllersMap[cfmStep.StepType].RollBack(e);
        }

        private void cfmStep_Commit(object sender, CfmEventArgs e)
        {
            IConfigurableMethodStep cfmStep = sender as IConfigurableMethodStep;
            
            e.ActionDone = m_StepControllersMap[cfmStep.StepType].Commit(e);
        }

        /// <summary>
        /// Finishes the workflow.
        /// </summary>
        protected override bool FinishWorkflow()
        {
            // The base result is always replaced below, so the value returned tells only whether
            // compiling and saving succeeded.
            bool bRet = base.FinishWorkflow();

            //prepare and save applicaton file to disk
            ICompilerFactory compilerFactory = FactoryRepository.GetFactory<ICompilerFactory>();

            try
            {
                // Compile runs before the calibration and the type override below change the
                // template.
                IApplicationCompiler compiler = compilerFactory.CreatePartialCompiler(m_currentModelState.ApplicationTemplate);
                compiler.Compile();

                string fileName = m_currentModelState.CandidateFileName;
                IApplication template = m_currentModelState.ApplicationTemplate;
                // The template XML node is also taken here, ahead of those changes, and then
                // enriched with the original permanent items.
                XmlNode tempNode = ApxManager.SaveTemplateNode(m_currentModelState.ApplicationTemplate, false);
                
                pAddSessionInfosToNode(ref tempNode);
                //Graphic Calibration process
                GraphicCalibrator calibrator = new GraphicCalibrator(template);
                calibrator.AllignProxyContainerInterfacePoints();
                //Mech Selector Type Override
                _executeTypeOverrideOnMechSelector(template as IApplicationTemplate);
                ApdManager.Save(template, fileName, eFileFormat.WCIIaSsc5XP, compiler.GetResult(eFileFormat.WCIIaSsc5XP), tempNode);

                bRet = true;
            }
            catch (Exception ex)
            {
                // Any exception from compiling, calibrating, overriding or saving lands here, so
                // the failure is shown to the user instead of being thrown.
                MessageBox.Show("Error:" + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                bRet = false;
            }

            return bRet;
        }

        #endregion Private methods 
        #region Public methods (1) 

        public IWorkflowResult GetResult()
        {
            return m_Result;
        }
        #endregion Public methods 
        #region Private methods (1) 

        private void _executeTypeOverrideOnMechSelector(IApplicationTemplate appTemplate)
        {
            ITypeBuilder builder = TypeBuilder.GetInstance();
            IConditionContainer ct = appTemplate.Conditions;

            List<INetworkItem> mechSelectorList = new List<INetworkItem>();
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INetworkItem> permanentItems = ((IApplication)appTemplate).NetworkProfile.PermanentItems;
            foreach (INetworkItem item in permanentItems)
            {
                // Only permanent items that a condition refers to by key count as mechanical
                // selectors.
                if (ct.FindConditionByKey(item))
                {
                    mechSelectorList.Add(item);
                }
            }

            // Each selector's type override becomes an enum with a single entry: the state
            // matching its current value. That state comes from an existing enum override when
            // there is one, and otherwise from the value itself.
            foreach (INetworkItem item in mechSelectorList)
            {
                List<INameValueCouple<int, string>> newEnumEntries = new List<INameValueCouple<int, string>>();
                IEnumType oEnumType = item.TypeOverride as IEnumType;
                IEnumValue oEnumVal = item.Value as IEnumValue;

                if (oEnumType != null)
                {
                    //we need check for skinned graphics
                    IState state = oEnumType.States.GetStateByValue(oEnumVal.ToState().Value);
                    newEnumEntries.Add(new NameValueCouple<int, string>(state.Name, state.Value));
                }
                else
                {
                    newEnumEntries.Add(new NameValueCouple<int, string>(oEnumVal.ToState().Name, oEnumVal.ToState().Value));
                }
                item.TypeOverride = builder.BuildEnumType(newEnumEntries);
            }
        }

        private void pAddSessionInfosToNode(ref XmlNode oTemplateNode)
        {
            const string PERMIT_ITEM_NODE_NAME = "PermanentItems";
            const string PERMIT_ITEM_ROOT_NODE_NAME = "Item";
            XmlDocument xmldoc = new XmlDocument();
            // The node is copied into a new XmlDocument by reparsing its OuterXml. The caller's
            // reference then points at the new root, so the node passed in is left as it was.
            xmldoc.LoadXml(oTemplateNode.OuterXml);
            XmlNode node = xmldoc.DocumentElement;
            XmlElement oPermitItems = XmlUtility.AddNode(xmldoc, node, PERMIT_ITEM_NODE_NAME);
            XmlElement oPemitItem;

            foreach (INetworkItem item in m_currentModelState.OriginalPermanentItems)
            {
                oPemitItem = XmlUtility.AddNode(xmldoc, oPermitItems, PERMIT_ITEM_ROOT_NODE_NAME);
                // Each item gets the attributes Key, IsMechanicalSelector ("True" or "False"),
                // Name and the serialized Value. IsMechanicalSelector is "False" when there are no
                // original conditions.
                oPemitItem.SetAttribute("Key", item.Key);

                bool isMechSelector = false;
                if (m_currentModelState.OriginalConditions != null)
                {
                    isMechSelector = m_currentModelState.OriginalConditions.FindConditionByKey(item);
                }
                oPemitItem.SetAttribute("IsMechanicalSelector", isMechSelector.ToString());

                oPemitItem.SetAttribute("Name", item.Name);
                oPemitItem.SetAttribute("Value", item.Value.Serialize());
            }
            oTemplateNode = node;
        }

        #endregion Private methods 
    }
}
