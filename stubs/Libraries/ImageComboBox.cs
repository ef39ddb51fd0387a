// Stand-in for the icb ImageComboBox control: a ComboBox that draws each item with its picture from an ImageList.
using System.Drawing;
using System.Windows.Forms;

namespace icb
{
    /// <summary>An entry of an ImageComboBox; the box shows its Text.</summary>
    public class ImageComboBoxItem
    {
        public ImageComboBoxItem()
        {
            ImageIndex = -1;
        }

        public Font Font { get; set; }
        /// <summary>Key of the picture in the ImageList, or its index written as text; ImageIndex comes first.</summary>
        public string Image { get; set; }
        public int ImageIndex { get; set; }
        public int IndentLevel { get; set; }
        public object Item { get; set; }
        public string Text { get; set; }

        public override string ToString()
        {
            return Text ?? string.Empty;
        }
    }

    public class ImageComboBox : ComboBox
    {
        public ImageComboBox()
        {
            DrawMode = DrawMode.OwnerDrawFixed;
        }

        public ImageList ImageList { get; set; }
        /// <summary>Pixels per IndentLevel in the drop-down list.</summary>
        public int Indent { get; set; }

        public void ComboBoxRemoveItem(ImageComboBoxItem item)
        {
            Items.Remove(item);
        }

        private Image PictureOf(ImageComboBoxItem item)
        {
            if (ImageList == null || item == null) return null;
            int index = item.ImageIndex;
            int number;
            if (index < 0 && !string.IsNullOrEmpty(item.Image))
                index = int.TryParse(item.Image, out number) ? number : ImageList.Images.IndexOfKey(item.Image);
            return index >= 0 && index < ImageList.Images.Count ? ImageList.Images[index] : null;
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            if (e.Index >= 0 && e.Index < Items.Count)
            {
                ImageComboBoxItem item = Items[e.Index] as ImageComboBoxItem;
                int x = e.Bounds.X;
                if (item != null && (e.State & DrawItemState.ComboBoxEdit) == 0) x += Indent * item.IndentLevel;
                Image picture = PictureOf(item);
                if (picture != null)
                {
                    int size = e.Bounds.Height;
                    e.Graphics.DrawImage(picture, x, e.Bounds.Y, size, size);
                    x += size + 2;
                }
                Font font = item != null && item.Font != null ? item.Font : e.Font;
                Rectangle text = new Rectangle(x, e.Bounds.Y, e.Bounds.Right - x, e.Bounds.Height);
                TextRenderer.DrawText(e.Graphics, GetItemText(Items[e.Index]), font, text, e.ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
            }
            e.DrawFocusRectangle();
            base.OnDrawItem(e);
        }
    }
}
