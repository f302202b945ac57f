namespace ScriptWrappers
{
    /// <summary>
    /// A shape of the host document as ShapeWrapper shows it to scripts. Sizes and positions are in
    /// points.
    /// </summary>
    public interface IInteropShapeAdapter
    {
        float Width { get; set; }

        float Height { get; set; }

        float Left { get; set; }

        float Top { get; set; }

        string Name { get; }

        float Right();

        float Bottom();

        void Delete();
    }
}
