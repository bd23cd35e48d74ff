// Stand-in for AutoCAD's managed runtime and application services: a plain host that keeps
// in-memory drawings, not the real product.
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

namespace Autodesk.AutoCAD.Runtime
{
    public interface IExtensionApplication
    {
        void Initialize();
        void Terminate();
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class CommandMethodAttribute : Attribute
    {
        public CommandMethodAttribute(string globalName) { GlobalName = globalName; }
        public string GlobalName { get; }
    }

    public class Exception : System.Exception
    {
        public Exception() { }
        public Exception(string message) : base(message) { }
    }
}

namespace Autodesk.AutoCAD.ApplicationServices
{
    public static class Application
    {
        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();

        /// <summary>The COM-side application object of the running host.</summary>
        public static object AcadApplication => Interop.AcadApplication.Instance;

        public static bool IsQuitting { get; private set; }

        /// <summary>
        /// Quit only raises the IsQuitting flag here; AutoCAD closes the application.
        /// </summary>
        public static void Quit() { IsQuitting = true; }
    }

    public class DocumentCollectionEventArgs : EventArgs
    {
        public DocumentCollectionEventArgs(Document document) { Document = document; }
        public Document Document { get; }
    }

    public delegate void DocumentCollectionEventHandler(object sender, DocumentCollectionEventArgs e);

    public class CommandEventArgs : EventArgs
    {
        public CommandEventArgs(string globalCommandName) { GlobalCommandName = globalCommandName; }
        public string GlobalCommandName { get; }
    }

    public delegate void CommandEventHandler(object sender, CommandEventArgs e);

    public class DocumentCollection : IEnumerable<Document>
    {
        private readonly List<Document> documents = new List<Document>();
        private Document active;

        public event DocumentCollectionEventHandler DocumentCreated;
        public event DocumentCollectionEventHandler DocumentBecameCurrent;
        public event DocumentCollectionEventHandler DocumentToBeDestroyed;

        public int Count => documents.Count;

        public Document MdiActiveDocument
        {
            get => active;
            set
            {
                if (value == active) return;
                active = value;
                DocumentBecameCurrent?.Invoke(this, new DocumentCollectionEventArgs(value));
            }
        }

        /// <summary>Opens a drawing file of the stand-in's own format and makes it current.</summary>
        public Document Open(string fileName)
        {
            var doc = new Document(Database.Open(fileName));
            documents.Add(doc);
            active = doc;
            DocumentCreated?.Invoke(this, new DocumentCollectionEventArgs(doc));
            DocumentBecameCurrent?.Invoke(this, new DocumentCollectionEventArgs(doc));
            return doc;
        }

        public void Close(Document doc)
        {
            DocumentToBeDestroyed?.Invoke(this, new DocumentCollectionEventArgs(doc));
            documents.Remove(doc);
            if (active == doc) active = documents.Count > 0 ? documents[documents.Count - 1] : null;
        }

        public IEnumerator<Document> GetEnumerator() => documents.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Document
    {
        internal Document(Database db)
        {
            Database = db;
            Editor = new Editor(this);
            AcadDocument = new Interop.AcadDocument(this);
        }

        public Database Database { get; }
        public Editor Editor { get; }
        public string Name => Database.Filename;
        public Autodesk.AutoCAD.DatabaseServices.TransactionManager TransactionManager => Database.TransactionManager;
        public object AcadDocument { get; }

        public event CommandEventHandler CommandWillStart;

        /// <summary>Runs a command line in this drawing: listeners hear it before it starts.</summary>
        public void SendCommand(string globalName)
        {
            // The command is not run here, and only CommandWillStart is raised; AutoCAD queues the
            // command and then runs it.
            CommandWillStart?.Invoke(this, new CommandEventArgs(globalName.ToUpperInvariant()));
        }
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static class Application
    {
        public static DocumentCollection DocumentManager => ApplicationServices.Application.DocumentManager;

        /// <summary>Shows a WPF window as a modal dialog of the host and gives its result.</summary>
        public static bool? ShowModalWindow(object window) =>
            (bool?)window.GetType().GetMethod("ShowDialog", Type.EmptyTypes).Invoke(window, null);
    }
}
