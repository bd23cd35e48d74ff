// Stand-in for AutoCAD's command line editor: prompts are answered from a queue that the
// caller fills, and messages are kept; not the real product.
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;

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

    public class Editor
    {
        internal Editor(Document doc) { Document = doc; }
        public Document Document { get; }

        /// <summary>What was written to the command line.</summary>
        public List<string> Messages { get; } = new List<string>();

        /// <summary>The answers the next prompts get, in order; an empty queue cancels.</summary>
        public Queue<object> Answers { get; } = new Queue<object>();

        public void WriteMessage(string message, params object[] args) =>
            Messages.Add(args.Length == 0 ? message : string.Format(message, args));

        public PromptEntityResult GetEntity(string message)
        {
            WriteMessage(message);
            if (Answers.Count > 0 && Answers.Peek() is ObjectId)
                return new PromptEntityResult(PromptStatus.OK, (ObjectId)Answers.Dequeue());
            return new PromptEntityResult(PromptStatus.Cancel, ObjectId.Null);
        }

        public void Regen() { }
    }
}
