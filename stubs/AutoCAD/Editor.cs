// Stand-in for AutoCAD's command line editor: prompts are answered from a queue that the
// caller fills, and messages are kept; not the real product.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public enum PromptStatus { OK = 5100, Cancel = -5002, None = 5000, Error = -5001, Keyword = -5005 }

    public class PromptResult
    {
        public PromptResult(PromptStatus status) { Status = status; }
        public PromptStatus Status { get; }
        public string StringResult { get; set; }
    }

    public class PromptEntityResult : PromptResult
    {
        public PromptEntityResult(PromptStatus status, ObjectId id) : base(status) { ObjectId = id; }
        public ObjectId ObjectId { get; }
    }

    public class PromptPointOptions
    {
        public PromptPointOptions(string message) : this(message, "") { }
        public PromptPointOptions(string message, string globalKeywords) { Message = message; Keywords = globalKeywords; }
        public string Message { get; }
        public string Keywords { get; }
        public bool AllowNone { get; set; }
    }

    public class PromptPointResult : PromptResult
    {
        public PromptPointResult(PromptStatus status, Point3d value) : base(status) { Value = value; }
        public Point3d Value { get; }
    }

    public class PromptStringOptions
    {
        public PromptStringOptions(string message) { Message = message; }
        public string Message { get; }
        public string DefaultValue { get; set; } = "";
    }

    public class PromptDoubleOptions
    {
        public PromptDoubleOptions(string message) { Message = message; }
        public string Message { get; }
        public double DefaultValue { get; set; }
    }

    public class PromptDoubleResult : PromptResult
    {
        public PromptDoubleResult(PromptStatus status, double value) : base(status) { Value = value; }
        public double Value { get; }
    }

    public class PromptSelectionOptions
    {
        public string MessageForAdding { get; set; }
        public string MessageForRemoval { get; set; }
    }

    public class SelectionFilter
    {
        public SelectionFilter(TypedValue[] values) { Values = values; }
        public TypedValue[] Values { get; }
    }

    public class SelectedObject
    {
        public SelectedObject(ObjectId id) { ObjectId = id; }
        public ObjectId ObjectId { get; }
    }

    public class SelectionSet : IEnumerable
    {
        private readonly List<SelectedObject> items;
        public SelectionSet(IEnumerable<ObjectId> ids) { items = ids.Select(id => new SelectedObject(id)).ToList(); }
        public int Count => items.Count;
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    public class PromptSelectionResult : PromptResult
    {
        public PromptSelectionResult(PromptStatus status, SelectionSet value) : base(status) { Value = value; }
        public SelectionSet Value { get; }
    }

    public class Editor
    {
        internal Editor(Document doc) { Document = doc; }
        public Document Document { get; }

        /// <summary>What was written to the command line.</summary>
        public List<string> Messages { get; } = new List<string>();

        /// <summary>The answers the next prompts get, in order; an empty queue cancels.</summary>
        public Queue<object> Answers { get; } = new Queue<object>();

        /// <summary>
        /// Messages are only added to the Messages list here; AutoCAD prints them on the command
        /// line.
        /// </summary>
        public void WriteMessage(string message, params object[] args) =>
            Messages.Add(args.Length == 0 ? message : string.Format(message, args));

        public PromptEntityResult GetEntity(string message)
        {
            WriteMessage(message);
            if (Answers.Count > 0 && Answers.Peek() is ObjectId)
                return new PromptEntityResult(PromptStatus.OK, (ObjectId)Answers.Dequeue());
            return new PromptEntityResult(PromptStatus.Cancel, ObjectId.Null);
        }

        /// <summary>A point answer picks it; a keyword answer (text) takes the keyword.</summary>
        public PromptPointResult GetPoint(PromptPointOptions options)
        {
            WriteMessage(options.Message);
            if (Answers.Count > 0 && Answers.Peek() is Point3d)
                return new PromptPointResult(PromptStatus.OK, (Point3d)Answers.Dequeue());
            if (Answers.Count > 0 && Answers.Peek() is string)
                return new PromptPointResult(PromptStatus.Keyword, default(Point3d)) { StringResult = (string)Answers.Dequeue() };
            return new PromptPointResult(options.AllowNone ? PromptStatus.None : PromptStatus.Cancel, default(Point3d));
        }

        /// <summary>A text answer is typed; an empty one takes the default.</summary>
        public PromptResult GetString(PromptStringOptions options)
        {
            WriteMessage(options.Message);
            if (Answers.Count > 0 && Answers.Peek() is string)
            {
                var text = (string)Answers.Dequeue();
                return new PromptResult(PromptStatus.OK) { StringResult = text.Length == 0 ? options.DefaultValue : text };
            }
            return new PromptResult(PromptStatus.Cancel);
        }

        public PromptDoubleResult GetDouble(PromptDoubleOptions options)
        {
            WriteMessage(options.Message);
            if (Answers.Count > 0 && Answers.Peek() is double)
                return new PromptDoubleResult(PromptStatus.OK, (double)Answers.Dequeue());
            return new PromptDoubleResult(PromptStatus.Cancel, options.DefaultValue);
        }

        /// <summary>An answer of object ids selects them.</summary>
        public PromptSelectionResult GetSelection(PromptSelectionOptions options, SelectionFilter filter)
        {
            // The filter is ignored: every queued id lands in the set, whereas AutoCAD lets only
            // objects that match the filter be selected.
            WriteMessage(options.MessageForAdding);
            if (Answers.Count > 0 && Answers.Peek() is ObjectId[])
                return new PromptSelectionResult(PromptStatus.OK, new SelectionSet((ObjectId[])Answers.Dequeue()));
            return new PromptSelectionResult(PromptStatus.Cancel, null);
        }

        public Matrix3d CurrentUserCoordinateSystem { get; set; } = Matrix3d.Identity;

        public ViewTableRecord CurrentView { get; private set; }
        /// <summary>
        /// This only stores the record; in AutoCAD, setting the current view changes what the
        /// viewport shows.
        /// </summary>
        public void SetCurrentView(ViewTableRecord view) { CurrentView = view; }

        /// <summary>
        /// Regen does nothing in this stub, unlike AutoCAD, where it regenerates the drawing's
        /// display.
        /// </summary>
        public void Regen() { }
    }
}
