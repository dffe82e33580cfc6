using System.Drawing;
using System.Windows.Forms;

namespace QuataRo.Shared.Components.UI
{
    /// <summary>A command link: a button whose image and text sit on the left, each aligned vertically as set.</summary>
    public class CommandLink : Button
    {
        public enum VerticalAlign { Top, Middle, Bottom }

        private VerticalAlign imageAlign = VerticalAlign.Middle, textAlign = VerticalAlign.Middle;

        public CommandLink()
        {
            TextImageRelation = TextImageRelation.ImageBeforeText;
            ImageAlign = TextAlign = ContentAlignment.MiddleLeft;
        }

        public VerticalAlign ImageVerticalAlign
        {
            get { return imageAlign; }
            set { imageAlign = value; ImageAlign = Left(value); }
        }

        public VerticalAlign TextVerticalAlign
        {
            get { return textAlign; }
            set { textAlign = value; TextAlign = Left(value); }
        }

        private static ContentAlignment Left(VerticalAlign align) =>
            align == VerticalAlign.Top ? ContentAlignment.TopLeft : align == VerticalAlign.Bottom ? ContentAlignment.BottomLeft : ContentAlignment.MiddleLeft;
    }
}
