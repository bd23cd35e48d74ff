// Stand-in for AutoCAD's entities: plain in-memory objects, not the real product.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Entity : DBObject
    {
        public string Layer { get; set; } = "0";
        public ObjectId LayerId { get; set; }
        public bool Highlighted { get; private set; }
        public void Highlight() { Highlighted = true; }
        public void Unhighlight() { Highlighted = false; }
    }
}
