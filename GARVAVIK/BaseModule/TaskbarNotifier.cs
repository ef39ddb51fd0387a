/*
 * Runs a borderless, top-most pop-up that stays anchored to the bottom right of the primary
 * screen's working area. A single Windows Forms timer drives a four-state machine. Show works out
 * the per-tick height steps and moves Hidden to Appearing. Each tick then grows the window until
 * it reaches FullSize, waits timeToStay in Visible, and shrinks it in Disappearing until Finish
 * closes the form. The mouse handlers record which area the pointer is over. Painting uses that to
 * pick the close-button frame and the underlines, and the ticks use it to hold or re-grow the
 * pop-up.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GARVAVIK.BaseModule
{
    /// <summary>
    /// The pop-up at the bottom right of the screen that the alerts use: a background bitmap with a
    /// status icon, a close button, a title and a text. Show(in, stay, out) lets it grow out of
    /// the taskbar, stay, and sink back.
    /// </summary>
    public class TaskbarNotifier : Form
    {
        /// <summary>
        /// Only Hidden blocks showing: SetVisibleCore keeps the window hidden in that state, so the
        /// form appears only once Show has moved it out of Hidden.
        /// </summary>
        private enum PopupState { Hidden, Appearing, Visible, Disappearing }

        /// <summary>
        /// Example: Show(500, 3000, 500) with a 200-pixel-high background gives 200 * 10 / 500 = 4
        /// pixels per tick, so the pop-up grows in over about 50 ticks.
        /// </summary>
        private const int Step = 10; // ms per animation step

        private Bitmap backgroundBitmap;
        /// <summary>
        /// CloseRectangle takes one third of this bitmap's width as a frame, and OnPaint picks
        /// frame 0, 1 or 2 from the hover and press flags.
        /// </summary>
        private Bitmap closeBitmap;      // three frames side by side: normal, mouse over, pressed
        private Bitmap statusBitmap;
        private Point closeLocation;
        private Point statusLocation;
        private Rectangle titleRectangle;
        private Rectangle contentRectangle;
        private string titleText = string.Empty;
        private string contentText = string.Empty;

        /// <summary>
        /// Only Show, timer_Tick and Finish change this, and timer_Tick switches on it to decide
        /// whether to grow, wait or shrink.
        /// </summary>
        private PopupState state = PopupState.Hidden;
        /// <summary>The height last set: a window manager may keep the window's own Height from following it.</summary>
        private int shownHeight;
        /// <summary>
        /// It is a Windows Forms timer, so its ticks run on the UI thread and can resize the form
        /// directly. Its Interval alternates between Step while animating and timeToStay while
        /// Visible.
        /// </summary>
        private Timer timer = new Timer();
        /// <summary>
        /// Both increments are pixels per tick and at least 1; every call to Show recomputes them,
        /// even one made while the pop-up is already up.
        /// </summary>
        private int showIncrement, hideIncrement, timeToStay;
        /// <summary>
        /// The ticks read only mouseOverPopup. OnMouseMove sets the three area flags so that at
        /// most one of them is true, with close taking precedence over title and title over
        /// content.
        /// </summary>
        private bool mouseOverPopup, mouseOverClose, mouseOverTitle, mouseOverContent, mouseDown;

        public bool CloseClickable = true;
        public bool TitleClickable = false;
        public bool ContentClickable = true;
        public bool EnableSelectionRectangle = true;
        /// <summary>
        /// While Visible, a tick that finds the pointer over the pop-up leaves it Visible, so the
        /// next check comes after another full timeToStay.
        /// </summary>
        public bool KeepVisibleOnMousOver = true;
        /// <summary>
        /// While Disappearing, the pointer over the pop-up turns it back to Appearing from its
        /// current height.
        /// </summary>
        public bool ReShowOnMouseOver = false;

        public event EventHandler CloseClick;
        public event EventHandler TitleClick;
        public event EventHandler ContentClick;

        public TaskbarNotifier()
        {
            FormBorderStyle = FormBorderStyle.None;
            StartPosition = FormStartPosition.Manual;
            ShowInTaskbar = false;
            TopMost = true;
            // These are placeholders: SetHeight replaces both the width and the position with
            // FullSize and the working-area corner.
            Size = new Size(185, 1);
            // Double buffering matters here because every mouse move calls Invalidate, and
            // redrawing unbuffered would flicker.
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint, true);
            timer.Tick += new EventHandler(timer_Tick);
        }

        #region Properties
        public Rectangle TitleRectangle
        {
            get { return titleRectangle; }
            // Each setter calls Invalidate so that the new value shows at the next paint.
            set { titleRectangle = value; Invalidate(); }
        }

        public Rectangle ContentRectangle
        {
            get { return contentRectangle; }
            set { contentRectangle = value; Invalidate(); }
        }

        public string TitleText
        {
            get { return titleText; }
            // Null becomes an empty string so that OnPaint never has to handle null text.
            set { titleText = value ?? string.Empty; Invalidate(); }
        }

        public string ContentText
        {
            get { return contentText; }
            set { contentText = value ?? string.Empty; Invalidate(); }
        }

        /// <summary>Full size of the pop-up: the background, or the text areas without one.</summary>
        private Size FullSize
        {
            get
            {
                if (backgroundBitmap != null)
                    return backgroundBitmap.Size;
                // Example: a title at (8,8,150,20) and content at (8,30,150,60) unite to a right
                // edge of 158 and a bottom of 90, giving a 166 x 98 pop-up.
                Rectangle r = Rectangle.Union(titleRectangle, contentRectangle);
                return new Size(r.Right + 8, r.Bottom + 8);
            }
        }

        private Rectangle CloseRectangle
        {
            get
            {
                if (closeBitmap == null)
                    return Rectangle.Empty;
                // The size is one frame, a third of the bitmap's width, placed at the point given
                // to SetCloseBitmap; with no close bitmap the empty rectangle contains no point,
                // so the close button cannot be hit.
                return new Rectangle(closeLocation, new Size(closeBitmap.Width / 3, closeBitmap.Height));
            }
        }

        protected override bool ShowWithoutActivation
        {
            // Returning true lets the pop-up appear without taking focus from the window the user
            // is working in.
            get { return true; }
        }
        #endregion

        #region Bitmaps
        /// <summary>The pixels of transparencyColor are see-through.</summary>
        public void SetBackgroundBitmap(Image image, Color transparencyColor)
        {
            backgroundBitmap = new Bitmap(image);
            // The form-level transparency key makes those pixels of the window see-through, which
            // gives the pop-up the shape of the background bitmap.
            TransparencyKey = transparencyColor;
            // The window is placed again at the new bitmap's width, still one pixel tall at the
            // bottom right.
            SetHeight(1);
        }

        public void SetCloseBitmap(Image image, Color transparencyColor, Point position)
        {
            closeBitmap = new Bitmap(image);
            // Unlike the form's TransparencyKey, MakeTransparent affects only this bitmap, so the
            // background shows through its keyed pixels.
            closeBitmap.MakeTransparent(transparencyColor);
            closeLocation = position;
        }

        public void SetStatusBitmap(Image image, Color transparencyColor, Point position)
        {
            statusBitmap = new Bitmap(image);
            statusBitmap.MakeTransparent(transparencyColor);
            statusLocation = position;
        }
        #endregion

        #region Show / hide
        /// <summary>Grows in over timeToShow ms, stays timeToStay ms and sinks over timeToHide ms.</summary>
        public void Show(int timeToShow, int timeToStay, int timeToHide)
        {
            Size full = FullSize;
            // The time divided by Step gives the number of ticks, and the full height spread over
            // those ticks gives the pixels per tick. The inner Max avoids dividing by zero, and
            // the outer Max keeps the step at one pixel or more.
            showIncrement = Math.Max(1, full.Height * Step / Math.Max(1, timeToShow));
            hideIncrement = Math.Max(1, full.Height * Step / Math.Max(1, timeToHide));
            this.timeToStay = timeToStay;

            // A call while Appearing only updates the increments and the stay time; the running
            // animation carries on.
            switch (state)
            {
                case PopupState.Hidden:
                    // The pop-up starts one pixel tall on the taskbar edge, so the ticks can grow
                    // it upward.
                    SetHeight(1);
                    state = PopupState.Appearing;
                    // The state has to be Appearing before this call, because SetVisibleCore
                    // refuses to show the window while the state is Hidden.
                    base.Show();
                    timer.Interval = Step;
                    timer.Start();
                    break;
                case PopupState.Visible:
                    // Shown again while up: it stays for the whole time again.
                    timer.Stop();
                    // Restarting with the stay interval makes the wait begin again from now.
                    timer.Interval = Math.Max(1, timeToStay);
                    timer.Start();
                    break;
                case PopupState.Disappearing:
                    // The timer is still running, so the next tick grows the pop-up from whatever
                    // height it had reached.
                    state = PopupState.Appearing;
                    timer.Interval = Step;
                    break;
            }
        }

        /// <summary>The callers set Visible while they fill it in: the pop-up only appears through Show.</summary>
        protected override void SetVisibleCore(bool value)
        {
            // While Hidden, any attempt to show the window only sets Visible to false.
            base.SetVisibleCore(value && state != PopupState.Hidden);
        }

        /// <summary>Each pop-up is shown once: when it has gone it is closed (and disposed).</summary>
        private void Finish()
        {
            // The timer stops before Close, so no tick resizes the form after it has been closed.
            timer.Stop();
            state = PopupState.Hidden;
            Close();
        }

        /// <summary>Sets the height with the bottom on the working area's bottom, at the right.</summary>
        private void SetHeight(int height)
        {
            // SetBounds puts the left edge at area.Right - width - 1 and the top at area.Bottom -
            // height - 1, so a change of height moves only the top. For example, with a bottom of
            // 1040 and a height of 50, the top is 989.
            Rectangle area = Screen.PrimaryScreen.WorkingArea;
            Size full = FullSize;
            // Ticks read this stored value rather than Height, as the field's own comment
            // explains.
            shownHeight = height;
            SetBounds(area.Right - full.Width - 1, area.Bottom - height - 1, full.Width, height);
        }

        private void timer_Tick(object sender, EventArgs e)
        {
            // The full height is read again on every tick, so a background set during the
            // animation changes the target height.
            int full = FullSize.Height;
            switch (state)
            {
                case PopupState.Appearing:
                    // The last step is clamped to the full height. For example, with full 200,
                    // shownHeight 198 and an increment of 4, the height is set to 200 and the
                    // state becomes Visible.
                    if (shownHeight + showIncrement < full)
                        SetHeight(shownHeight + showIncrement);
                    else
                    {
                        SetHeight(full);
                        state = PopupState.Visible;
                        // The whole stay is a single long tick, and the next tick starts the
                        // disappearing phase.
                        timer.Interval = Math.Max(1, timeToStay);
                    }
                    break;
                case PopupState.Visible:
                    // The pop-up stays Visible with the same stay interval, so it checks the mouse
                    // again only after another timeToStay.
                    if (KeepVisibleOnMousOver && mouseOverPopup)
                        break;
                    // The first shrinking step comes one Step later, not on this tick.
                    state = PopupState.Disappearing;
                    timer.Interval = Step;
                    break;
                case PopupState.Disappearing:
                    // The interval is already Step, so growing resumes at the next tick without
                    // any change to the timer.
                    if (ReShowOnMouseOver && mouseOverPopup)
                        state = PopupState.Appearing;
                    else if (shownHeight - hideIncrement > 0)
                        SetHeight(shownHeight - hideIncrement);
                    else
                        Finish();
                    break;
            }
        }
        #endregion

        #region Drawing
        protected override void OnPaintBackground(PaintEventArgs e)
        {
            base.OnPaintBackground(e);
            // The base call fills the back colour first, then the bitmap is drawn at its natural
            // size from the top-left corner.
            if (backgroundBitmap != null)
                e.Graphics.DrawImage(backgroundBitmap, 0, 0, backgroundBitmap.Width, backgroundBitmap.Height);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            if (statusBitmap != null)
                g.DrawImage(statusBitmap, statusLocation.X, statusLocation.Y, statusBitmap.Width, statusBitmap.Height);
            if (closeBitmap != null)
            {
                Rectangle close = CloseRectangle;
                // Frame 0 is normal, 1 is under the mouse and 2 is pressed; a press shows frame 2
                // only while the pointer is over the button.
                int frame = mouseOverClose ? (mouseDown ? 2 : 1) : 0;
                // The source rectangle cuts the chosen frame out of the three frames laid side by
                // side.
                g.DrawImage(closeBitmap, close, new Rectangle(frame * close.Width, 0, close.Width, close.Height), GraphicsUnit.Pixel);
            }
            // The font is created and disposed on every paint. The title is always bold and is
            // underlined as well when the pointer is over it and it is clickable.
            using (Font title = new Font(Font, (mouseOverTitle && TitleClickable) ? FontStyle.Bold | FontStyle.Underline : FontStyle.Bold))
                TextRenderer.DrawText(g, titleText, title, titleRectangle, Color.Black, TextFormatFlags.Left | TextFormatFlags.WordBreak | TextFormatFlags.EndEllipsis);
            using (Font content = new Font(Font, (mouseOverContent && ContentClickable) ? FontStyle.Underline : FontStyle.Regular))
                TextRenderer.DrawText(g, contentText, content, contentRectangle, Color.Black, TextFormatFlags.HorizontalCenter | TextFormatFlags.WordBreak | TextFormatFlags.EndEllipsis);
            // The focus rectangle is drawn only over a clickable area that is under the pointer.
            if (EnableSelectionRectangle && mouseOverTitle && TitleClickable)
                ControlPaint.DrawFocusRectangle(g, titleRectangle);
            if (EnableSelectionRectangle && mouseOverContent && ContentClickable)
                ControlPaint.DrawFocusRectangle(g, contentRectangle);
        }
        #endregion

        #region Mouse
        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            // Entering the window sets only the pop-up flag; the area flags wait for the first
            // mouse move.
            mouseOverPopup = true;
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            // Clearing every flag lets the next Visible tick start hiding the pop-up and removes
            // the hover drawing.
            mouseOverPopup = mouseOverClose = mouseOverTitle = mouseOverContent = false;
            Invalidate();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            mouseOverPopup = true;
            // With CloseClickable false, the close area is treated as title or content if it
            // overlaps them.
            mouseOverClose = CloseClickable && CloseRectangle.Contains(e.Location);
            mouseOverTitle = !mouseOverClose && titleRectangle.Contains(e.Location);
            mouseOverContent = !mouseOverClose && !mouseOverTitle && contentRectangle.Contains(e.Location);
            // The hand cursor appears only over an area that reacts to a click.
            Cursor = (mouseOverClose || (mouseOverTitle && TitleClickable) || (mouseOverContent && ContentClickable)) ? Cursors.Hand : Cursors.Default;
            Invalidate();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // The press is shown only through the close button's frame; the title and content
            // drawing ignore it.
            mouseDown = true;
            Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            mouseDown = false;
            // CloseClick is raised before Finish, so its handlers still see an open form. The
            // return skips Invalidate on a form that has just been closed.
            if (mouseOverClose)
            {
                if (CloseClick != null) CloseClick(this, EventArgs.Empty);
                Finish();
                return;
            }
            else if (mouseOverTitle && TitleClickable)
            {
                if (TitleClick != null) TitleClick(this, EventArgs.Empty);
            }
            else if (mouseOverContent && ContentClickable)
            {
                if (ContentClick != null) ContentClick(this, EventArgs.Empty);
            }
            Invalidate();
        }
        #endregion

        protected override void Dispose(bool disposing)
        {
            // The timer is created by this class and is not in a components container, so it is
            // disposed here.
            if (disposing)
                timer.Dispose();
            base.Dispose(disposing);
        }
    }
}
