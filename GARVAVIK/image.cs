using System.Drawing;
using System.IO;
namespace GARVAVIK
{
    /// <summary>
    /// Emoticon entry: image, tooltip and the chat text code that stands for it.
    /// </summary>
    class image
    {
        private string imagePath;
        private string tooltip;
        private string ASCText;
        private Image img;

        /// <summary>
        /// Khởi tạo icon cho mặt cười hoặc load mặt cười có sẵn
        /// </summary>
        /// <param name="_imagePath">link đường dẫn</param>
        /// <param name="_tooltip">nội dung tooltip</param>
        /// <param name="_ASCText">phần miêu tả biểu cảm</param>
        public image(string _imagePath, string _tooltip, string _ASCText)
        {
            imagePath = _imagePath;
            tooltip = _tooltip;
            ASCText = _ASCText;
            // A missing file is replaced by the built-in alert image, which is written to the
            // Image folder under PathApp; Path then points at that file and the tooltip names the
            // missing path.
            if (!File.Exists(_imagePath))
            {
                img = GARVAVIK.Properties.Resources.alert;
                // Save throws if the Image folder under PathApp is missing, and the exception
                // leaves this constructor.
                img.Save(Program.PathApp + @"\Image\alert.gif");
                imagePath = Program.PathApp + @"\Image\alert.gif";
                tooltip = "Can not found file:  " + _imagePath;
            }
            else
                img = Image.FromFile(_imagePath, true);
        }
        /// <summary>
        /// Khởi tạo icon đại diện từ mặt cười
        /// </summary>
        /// <param name="_img">ảnh mặt cười</param>
        /// <param name="_tooltip">nội dung tooltip</param>
        /// <param name="_ASCText">phần miêu tả biểu cảm</param>
        public image(Image _img, string _tooltip, string _ASCText)
        {
            tooltip = _tooltip;
            ASCText = _ASCText;
            img = _img;
            // No file backs an image built this way, so Path is set to the current working
            // directory, not to an image file.
            imagePath = System.Environment.CurrentDirectory;
        }
        /// <summary>
        /// Đường dẫn hình ảnh
        /// </summary>
        public string Path
        {
            get
            {
                return imagePath;
            }
            set
            {
                imagePath = value;
            }
        }
        /// <summary>
        /// Văn bản của tooltip
        /// </summary>
        public string Tooltip
        {
            get
            {
                return tooltip;
            }
            set
            {
                tooltip = value;
            }
        }
        /// <summary>
        /// Phần mã tương ứng khi chat
        /// </summary>
        public string ASCText_
        {
            get
            {
                return ASCText;
            }
            set
            {
                ASCText = value;
            }
        }
        /// <summary>
        /// Ảnh
        /// </summary>
        public Image Image
        {
            get
            {
                return img;
            }
            set
            {
                img = value;
            }
        }
    }
}
