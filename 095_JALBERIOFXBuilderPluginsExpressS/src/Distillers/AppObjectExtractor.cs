/*
 * Extracts one application element by cutting its links. Its inputs are detached from their
 * sources, then its outputs from their targets, then its attributes from their sources. Each step
 * goes through the base extractor helpers, which receive the shared synchronizer and record their
 * work in a fresh ElementExtractionInfo. The info is kept in a field, so each call replaces the
 * previous result and one instance serves one extraction at a time.
 */
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Items;
using JALBERIO.Common.Application;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Distillers
{
    public class AppObjectExtractor : AppElementExtractor
    {
        #region Constructors
        public AppObjectExtractor( )
        {
        }
        #endregion

        #region AppElementExtractor
        public override ElementExtractionInfo ExtractElement( ApplicationSynchronizer synchronizer,IApplicationTemplate oApplication, object oElement)
        {
            IApplicationElement oAppObject = oElement as IApplicationElement;

            // A new info object per call is keyed and named from the element and collects the
            // messages and errors of this extraction only.
            m_info = new ElementExtractionInfo(oAppObject);

            // The order is inputs, outputs, attributes, so any messages recorded in the info
            // appear in that sequence.
            pDisconnectInputs(synchronizer, oApplication, oAppObject);
            pDisconnectOutputs(synchronizer, oApplication, oAppObject);
            pDisconnectAttributes(synchronizer, oApplication, oAppObject);

            return m_info;
        }
        #endregion

        #region Private Members
        void pDisconnectAttributes( ApplicationSynchronizer synchronizer, IApplicationTemplate oApplication, IApplicationElement oAppObject)
        {
            // Attributes are handled like inputs: each one is treated as a target, loses its
            // source, and gets the same trailing 0 argument.
            foreach (IApplicationItem inputAppItem in oAppObject.Attributes)
            {
                ITarget inputItem = inputAppItem as ITarget;
                pDisconnectAndRemoveSource(synchronizer, oApplication, oAppObject, inputItem , 0);
            }
        }

        void pDisconnectOutputs(ApplicationSynchronizer synchronizer, IApplicationTemplate oApplication, IApplicationElement oAppObject)
        {
            // Each output is treated as a source, and every target it feeds is disconnected and
            // removed.
            foreach (IApplicationItem outputItem in oAppObject.Outputs)
            {
                ISource oSource = outputItem as ISource;
                pDisconnectAndRemoveTargets(synchronizer, oApplication, oSource);
            }
        }

        void pDisconnectInputs(ApplicationSynchronizer synchronizer, IApplicationTemplate oApplication, IApplicationElement oAppObject)
        {
            foreach (IApplicationItem inputAppItem in oAppObject.Inputs)
            {
                ITarget inputItem = inputAppItem as ITarget;
                pDisconnectAndRemoveSource(synchronizer,oApplication, oAppObject, inputItem,0 );
            }
        }
        #endregion
    }
}
