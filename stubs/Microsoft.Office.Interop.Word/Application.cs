// Stand-in for Microsoft Word's interop (Microsoft.Office.Interop.Word): the Word application, no COM; documents live in memory.
using System;
using System.Collections.Generic;

namespace Microsoft.Office.Interop.Word
{
    public class Application
    {
        private Documents m_documents;

        public Application()
        {
            m_documents = new Documents(this);
        }

        public Documents Documents
        {
            get { return m_documents; }
        }

        /// <summary>The selection of the active document (the one added or opened last).</summary>
        public Selection Selection
        {
            get
            {
                if (m_documents.Count == 0)
                    throw new InvalidOperationException("This command is not available because no document is open.");
                return m_documents.Item(m_documents.Count).Selection;
            }
        }

        /// <summary>wdSaveChanges saves every open document that has a file name, then all are closed.</summary>
        public void Quit(ref object SaveChanges, ref object OriginalFormat, ref object RouteDocument)
        {
            while (m_documents.Count > 0)
            {
                Document document = m_documents.Item(m_documents.Count);
                object save = (SaveChanges is WdSaveOptions && (WdSaveOptions)SaveChanges == WdSaveOptions.wdSaveChanges && document.FullName != null)
                    ? WdSaveOptions.wdSaveChanges : WdSaveOptions.wdDoNotSaveChanges;
                document.Close(ref save, ref OriginalFormat, ref RouteDocument);
            }
        }
    }

    public class ApplicationClass : Application
    {
    }

    public class Documents
    {
        private Application m_application;
        private List<Document> m_documents = new List<Document>();

        internal Documents(Application application)
        {
            m_application = application;
        }

        internal int Count
        {
            get { return m_documents.Count; }
        }

        /// <summary>1-based, as in Word.</summary>
        internal Document Item(int index)
        {
            return m_documents[index - 1];
        }

        /// <summary>Adds a new empty document (no template) and makes it the active one.</summary>
        public Document Add(ref object Template, ref object NewTemplate, ref object DocumentType, ref object Visible)
        {
            Document document = new Document(m_application);
            m_documents.Add(document);
            return document;
        }

        internal void Remove(Document document)
        {
            m_documents.Remove(document);
        }
    }
}
