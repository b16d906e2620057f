/*
 * Steps an item's icon through consecutive image-list indexes on a UI-thread timer that is created
 * on first use and then reused; Animation restarts the cycle, each tick shows the next index, and
 * SetItemImageStopAnimation halts it on a fixed image.
 */
using System;
using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// List item whose image can be animated: Animation shows in turn the frames that follow the
    /// given index in the list's image list, until another image is set.
    /// </summary>
    public class ListViewExItem : ListViewItem
    {
        private const int FRAMES = 5;
        private const int FRAME_INTERVAL = 250;

        private Timer _timer;
        private int _firstFrame;
        private int _frame;

        public ListViewExItem(string text, int imageIndex)
            : base(text, imageIndex)
        {
        }

        public ListViewExItem(string[] items)
            : base(items)
        {
        }

        public void Animation(int firstFrame)
        {
            _firstFrame = firstFrame;
            _frame = 0;
            this.ImageIndex = firstFrame;
            // The timer is created only once, so repeated Animation calls don't attach extra Tick
            // handlers that would advance the frame more than once per tick.
            if (_timer == null)
            {
                _timer = new Timer();
                _timer.Interval = FRAME_INTERVAL;
                _timer.Tick += new EventHandler(_timer_Tick);
            }
            _timer.Start();
        }

        public void SetItemImageStopAnimation(int imageIndex)
        {
            if (_timer != null)
                _timer.Stop();
            this.ImageIndex = imageIndex;
        }

        private void _timer_Tick(object sender, EventArgs e)
        {
            ImageList images = this.ImageList;
            // ImageList follows the owning ListView, so removing the item from its list, or a list
            // without images, ends the animation.
            if (this.ListView == null || images == null)
            {
                _timer.Stop();
                return;
            }
            _frame = (_frame + 1) % FRAMES;
            int index = _firstFrame + _frame;
            // An index past the list's end shows the first frame instead. With first frame 10 and
            // 12 images, the cycle is 10, 11, 10, 10, 10.
            this.ImageIndex = index < images.Images.Count ? index : _firstFrame;
        }
    }
}
