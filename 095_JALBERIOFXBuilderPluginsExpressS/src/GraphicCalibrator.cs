using System;
using System.Collections.Generic;

using JALBERIO.Common.Application;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Items;

using JALBERIO.Utilities;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Drawing;

using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;


namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    /// <summary>
    /// Moves the sources and targets connected to container inputs and outputs so they line up with
    /// the container's connection points.
    /// </summary>
    public class GraphicCalibrator
    {
        /// <summary>
        /// mi gap di default degli input/output dei container di primo livello
        /// </summary>
        private const int K_DEVICEAPPLICATION_GAP = 70;
        /// <summary>
        /// mi gap di default degli input/output dei container di secondo livello
        /// </summary>
        private const int K_MACRO_GAP = 25;

        /// <summary>
        /// larghezza di default dei container di primo livello
        /// </summary>
        private const int K_DEVICEAPPLICATION_WIDTH = 270;

        /// <summary>
        /// larghezza di default dei container di secondo livello
        /// </summary>
        private const int K_MACRO_WIDTH = 190;

        /// <summary>
        /// numero di pixel di differenza tra una connessione e l'altra degli input/output dei container
        /// </summary>
        private const int K_DELTA_PIXEL = 16;

        /// <summary>
        /// numero di pixel di tolleranza di calcolo del container corretto per input
        /// </summary>
        private const int K_THRESHOLD_INPUT_PIXEL = 150;

        /// <summary>
        /// numero di pixel di tolleranza di calcolo del container corretto per output
        /// </summary>
        private const int K_THRESHOLD_OUTPUT_PIXEL = 150;
        
        private IApplication m_Application;

        public GraphicCalibrator(IApplication oApplication)
        {
            m_Application = oApplication;
        }

        /// <summary>
        /// Controlla che gli input/output dei proxycontainer siano allineati alle posizioni corrette
        /// e, se non lo sono, li allinea.
        /// </summary>
        public void AllignProxyContainerInterfacePoints()
        {
            int iNumDevices = m_Application.DeviceApplications.Count;
            // Every device application is aligned as a top-level container, with the application
            // as its parent.
            for (int iCount = 0; iCount < iNumDevices; iCount++)
            {
                // gestione tutti i container
                pAlignContainer(m_Application as IContainerElement, m_Application.DeviceApplications[iCount] as IContainerElement);
            }
        }

        private void pAlignContainer(IContainerElement oParentContainer, IContainerElement oContainerElement)
        {
            int iGap = K_DEVICEAPPLICATION_GAP;
            int iContainerWidth = K_DEVICEAPPLICATION_WIDTH;

            // Macros use the smaller gap and width of second-level containers.
            if (oContainerElement is IMacroObject)
            {
                iGap = K_MACRO_GAP;
                iContainerWidth = K_MACRO_WIDTH;
            }

            // gestisce gli input del container
            pAlignInputs(iGap, oParentContainer, oContainerElement, oContainerElement.Inputs);

            // gestisce gli output del container
            pAlignOutputs(iGap, iContainerWidth, oParentContainer, oContainerElement, oContainerElement.Outputs);

            // chiama ricorsivamente il metodo per tutti i container figli
            int iCount = oContainerElement.AppElements.Count;
            // Only children that are containers themselves are walked, recursively, with the
            // current container as their parent.
            for (int iAppElemCount = 0; iAppElemCount < iCount; iAppElemCount++)
            {
                IContainerElement oChildContainerElement = oContainerElement.AppElements[iAppElemCount] as IContainerElement;
                if (oChildContainerElement != null)
                    pAlignContainer(oContainerElement, oChildContainerElement);
            }
        }
        
        private void pAlignInputs(int gap, IContainerElement oParentContainer, IContainerElement oContainerElement, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationItem> oInputs)
        {
            // gestisce gli input del container
            int iInputCount = oInputs.Count;
            if (iInputCount > 0)
            {
                ICanvasElement oContainerCanvasElement = oContainerElement as ICanvasElement;
                int iX = oContainerCanvasElement.Location.X;
                // The first point sits at gap plus one delta, because iY is increased before each
                // input; e.g. Y=100 with a device gap gives 186, 202, and so on.
                int iY = oContainerCanvasElement.Location.Y + gap;                
                for (int iIntCnt = 0; iIntCnt < iInputCount; iIntCnt++)
                {
                    iY += K_DELTA_PIXEL;
                    ITarget oTarget = oInputs[iIntCnt] as ITarget;
                    ISource oSource = oTarget.Source;
                    if (oSource != null)
                    {
                        ICanvasElement oCntSlave = null;

                        // When the connection goes through a continuation, the continuation slave
                        // that feeds this target is moved instead of the source.
                        IContinuation oContinuation = oParentContainer.Continuations.GetContinuation(oSource, oTarget);
                        if (oContinuation != null)
                        {
                            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IContinuationSlave> oContinuationSlaves = oContinuation.Slaves;
                            oCntSlave = oContinuationSlaves.Find((cntSl) =>
                            {
                                return cntSl.Targets.Contains(oTarget);
                            });
                        }
                        else
                        {
                            oCntSlave = oSource as ICanvasElement;
                        }

                        // Only elements up to 149 px to the left of the container are moved, and
                        // only vertically; anything to the right or further away is left in place.
                        int iCompare = iX - oCntSlave.Location.X;
                        if (iCompare > 0 && iCompare < K_THRESHOLD_INPUT_PIXEL)
                        {
                            int iSrcX = oCntSlave.Location.X;
                            int iSrcY = iY;
                            oCntSlave.Location = new GraphicPoint(iSrcX, iSrcY);
                        }
                    }
                }
            }            
        }
        private void pAlignOutputs(int gap, int elementWidth, IContainerElement oParentContainer, IContainerElement oContainerElement, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationItem> oOutputs)
        {
            // gestisce gli output del container
            int iOutputCount = oOutputs.Count;
            if (iOutputCount > 0)
            {
                ICanvasElement oContainerCanvasElement = oContainerElement as ICanvasElement;
                // Outputs are measured from the right edge, using the default width rather than
                // the drawn width.
                int iX = oContainerCanvasElement.Location.X + elementWidth;
                int iY = oContainerCanvasElement.Location.Y + gap;

                for (int iIntCnt = 0; iIntCnt < iOutputCount; iIntCnt++)
                {
                    iY += K_DELTA_PIXEL;
                    ISource oSource = oOutputs[iIntCnt] as ISource;
                    // Every target of an output is aligned to the same Y.
                    foreach (ITarget oTarget in oSource.Targets)
                    {
                        ICanvasElement oCntSlave = null;

                        IContinuation oContinuation = oParentContainer.Continuations.GetContinuation(oSource, oTarget);
                        if (oContinuation != null)
                        {
                            // For a continuation, its master is moved.
                            oCntSlave = oContinuation.Master;
                        }
                        else
                        {
                            oCntSlave = oTarget as ICanvasElement;
                        }

                        // Only targets up to 149 px to the right of the output edge are moved.
                        int iCompare = oCntSlave.Location.X - iX;
                        if (iCompare > 0 && iCompare < K_THRESHOLD_OUTPUT_PIXEL)
                        {
                            int iSrcX = oCntSlave.Location.X;
                            int iSrcY = iY;
                            oCntSlave.Location = new GraphicPoint(iSrcX, iSrcY);
                        }
                    }
                }
            }
        }
    }
}
