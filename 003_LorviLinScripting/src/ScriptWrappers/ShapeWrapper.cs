/*
 * Exposes a shape to scripts as a Shape object. Its width, height, left and top read and write the
 * underlying adapter, while right and bottom are read-only. The wrapper also holds the list the
 * shape belongs to, so delete can detach it from that list and from the adapter, and fit scales it
 * to a bounding box.
 */
using LorviLin.Scripting;
using LorviLin.Scripting.Wrappers;
using System.Collections.Generic;

namespace ScriptWrappers
{
    [ScriptVisible("Shape")]
    public class ShapeWrapper : ValueWrapper
    {
        private readonly IInteropShapeAdapter _shapeAdapter;
        private readonly IList<IInteropShapeAdapter> _shapeList;
        private readonly string _name;

        public ShapeWrapper(IInteropShapeAdapter shapeAdapter, IList<IInteropShapeAdapter> shapeList)
        {
            _shapeAdapter = shapeAdapter;
            _shapeList = shapeList;
            // The name is copied once here, so ToString keeps returning this value even if the
            // adapter's name changes later.
            _name = shapeAdapter.Name;
        }

        [ScriptVisible("width")]
        public NumberWrapper Width 
        {
            get => new NumberWrapper(_shapeAdapter.Width);
            set => _shapeAdapter.Width = value.ToSingle();
        }

        [ScriptVisible("height")]
        public NumberWrapper Height
        {
            get => new NumberWrapper(_shapeAdapter.Height);
            set => _shapeAdapter.Height = value.ToSingle();
        }

        [ScriptVisible("left")]
        public NumberWrapper Left
        {
            get => new NumberWrapper(_shapeAdapter.Left);
            set => _shapeAdapter.Left = value.ToSingle();
        }

        [ScriptVisible("top")]
        public NumberWrapper Top
        {
            get => new NumberWrapper(_shapeAdapter.Top);
            set => _shapeAdapter.Top = value.ToSingle();
        }

        [ScriptVisible("right")]
        public NumberWrapper Right => new NumberWrapper(_shapeAdapter.Right());

        [ScriptVisible("bottom")]
        public NumberWrapper Bottom => new NumberWrapper(_shapeAdapter.Bottom());

        [ScriptVisible("delete")]
        public void Delete()
        {
            // The shape is removed from the list first, and then the adapter's own Delete runs.
            _shapeList.Remove(_shapeAdapter);
            _shapeAdapter.Delete();
        }

        [ScriptVisible("fit")]
        public void Fit(NumberWrapper maxWidth, NumberWrapper maxHeight)
        {
            float finalMaxWidth = maxWidth.ToSingle();
            float finalMaxHeight = maxHeight.ToSingle();
            // A 200x100 shape has a ratio of 2. Fitted to 300x100, it stays 200x100 through the
            // first branch. Fitted to 100x100, the height-based width of 200 is too wide, so the
            // second branch gives 100x50. If neither branch fits, the size is unchanged.
            double aspectRatio = (double) _shapeAdapter.Width / (double) _shapeAdapter.Height;
            double heightConversion = finalMaxHeight * aspectRatio;
            double widthConversion = finalMaxWidth / aspectRatio;
            if (heightConversion <= finalMaxWidth)
            {
                _shapeAdapter.Width = (float) heightConversion;
                _shapeAdapter.Height = finalMaxHeight;
                return;
            }
            if (widthConversion <= finalMaxHeight)
            {
                _shapeAdapter.Width = finalMaxWidth;
                _shapeAdapter.Height = (float) widthConversion;
            }
        }

        public override string ToString()
        {
            return _name;
        }
    }
}
