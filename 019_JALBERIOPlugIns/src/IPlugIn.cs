/*
 * Contract each plug-in exposes: a main form, images by kind, showing and closing, events attached
 * by name, and its descriptor through plugInType.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.PlugIns
{
    public enum ImageType {ICON, PREVIEW, BIG_IMAGE, ICON_ACTIVE,
        // Members the callers use under these names.
        
        }
    public interface IPlugIn : IDisposable
    {
        event EventHandler Closed;
        void AddEventHandler(string eventName, Delegate handler);
        void RemoveEventHandler(string eventName, Delegate handler);
        Form getMainForm();
        bool canClose { get; }
        Image getImage(ImageType imgType);
        void Show();
        IPlugInInfo plugInType { get; }
    }
}
