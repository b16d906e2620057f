/*
 * List item whose image can cycle on a WinForms timer that ticks on the UI thread. Animation
 * starts a loop through five consecutive images every 200 ms, and SetItemImageStopAnimation halts
 * it and sets a fixed image. The timer is created once and reused.
 */
using System;
using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Graphics
{
    /// <summary>
    /// A list view item that can animate its image: Animation cycles through the frames stored
    /// consecutively in the list's image list from the given index.
    /// </summary>
    public class ListViewExItem : ListViewItem
    {
        private const int ANIMATION_FRAMES = 5;
        private const int ANIMATION_INTERVAL = 200;

        private Timer _animationTimer;
        private int _firstFrameIndex;
        private int _frame;

        public ListViewExItem(string text)
            : base(text)
        {
        }

        public bool IsAnimated
        {
            // False before the first Animation call, since the timer is created lazily.
            get { return _animationTimer != null && _animationTimer.Enabled; }
        }

        public void Animation(int firstFrameIndex)
        {
            _firstFrameIndex = firstFrameIndex;
            _frame = 0;
            ImageIndex = firstFrameIndex;
            // Reusing the timer keeps a second call from attaching a second Tick handler, which
            // would advance two frames per tick.
            if (_animationTimer == null)
            {
                _animationTimer = new Timer();
                _animationTimer.Interval = ANIMATION_INTERVAL;
                _animationTimer.Tick += new EventHandler(_animationTimer_Tick);
            }
            _animationTimer.Start();
        }

        public void SetItemImageStopAnimation(int imageIndex)
        {
            if (_animationTimer != null)
                _animationTimer.Stop();
            ImageIndex = imageIndex;
        }

        private void _animationTimer_Tick(object sender, EventArgs e)
        {
            // An item removed from its list stops its own timer instead of changing a detached
            // item.
            if (ListView == null)
            {
                _animationTimer.Stop();
                return;
            }
            // With firstFrameIndex 10 the ticks show 11, 12, 13, 14, 10, …, so the image list must
            // hold indices up to firstFrameIndex + 4.
            _frame = (_frame + 1) % ANIMATION_FRAMES;
            ImageIndex = _firstFrameIndex + _frame;
        }
    }
}
