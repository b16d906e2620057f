using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using JALBERIO.Network.LON;
using JALBERIO.Common.AsynchEngine;

namespace JALBERIO.PlugIns.LON.Common
{
	/// <summary>
	/// Dialog that sends one NOP at a time to the engine each second and shows the last and
	/// averaged round trip on two trackbar meters. With a null engine no timer is created, so the
	/// form only displays.
	/// </summary>
	public class NetworkCongestionMeterForm : System.Windows.Forms.Form 
	{
		private System.Windows.Forms.TextBox lastRoundTrip;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.TextBox longTerm;
		private System.Windows.Forms.Label statusLb;
		private System.Windows.Forms.TrackBar shortTermSpeedTB;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.TrackBar longTermSpeedTB;
		internal System.Windows.Forms.PictureBox PictureBox1;
		private System.Windows.Forms.Button closeBt;
		private System.Windows.Forms.Label label4;

        /// <summary>
        /// Size of the ring buffer of round trips; the long-term figure is the mean of these slots,
        /// including ones still zero before the buffer first fills.
        /// </summary>
        const int   MAX_SAMPLES=20;

        private IAsynchLonNetworkDeviceEngine   _engine;
        private Timer                       _timer;

        private System.TimeSpan             _lastRoundTrip;
        /// <summary>
        /// -1 marks "no request outstanding"; any other value is the ID returned by asynchNOP and
        /// blocks new sends until _actionCompleted resets it.
        /// </summary>
        private long                        _pendingRequestID=-1; // no pending request
        private DateTime                    _lastRequestTimeStamp;
        private long[]                      _lastRoundTrips;
        private int                         _lastSampleIndex=0;

		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(JALBERIO.PlugIns.LON.Common.NetworkCongestionMeterForm));
			this.lastRoundTrip = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.longTerm = new System.Windows.Forms.TextBox();
			this.statusLb = new System.Windows.Forms.Label();
			this.shortTermSpeedTB = new System.Windows.Forms.TrackBar();
			this.label3 = new System.Windows.Forms.Label();
			this.longTermSpeedTB = new System.Windows.Forms.TrackBar();
			this.PictureBox1 = new System.Windows.Forms.PictureBox();
			this.closeBt = new System.Windows.Forms.Button();
			this.label4 = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.shortTermSpeedTB)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.longTermSpeedTB)).BeginInit();
			this.SuspendLayout();
			// 
			// lastRoundTrip
			// 
			this.lastRoundTrip.Location = new System.Drawing.Point(112, 120);
			this.lastRoundTrip.Name = "lastRoundTrip";
			this.lastRoundTrip.ReadOnly = true;
			this.lastRoundTrip.Size = new System.Drawing.Size(80, 20);
			this.lastRoundTrip.TabIndex = 0;
			this.lastRoundTrip.Text = "";
			this.lastRoundTrip.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 120);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(72, 23);
			this.label1.TabIndex = 1;
			this.label1.Text = "round trip [ms]";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(32, 192);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(56, 23);
			this.label2.TabIndex = 1;
			this.label2.Text = "long term [ms]";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// longTerm
			// 
			this.longTerm.Location = new System.Drawing.Point(112, 192);
			this.longTerm.Name = "longTerm";
			this.longTerm.ReadOnly = true;
			this.longTerm.Size = new System.Drawing.Size(80, 20);
			this.longTerm.TabIndex = 0;
			this.longTerm.Text = "";
			this.longTerm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// statusLb
			// 
			this.statusLb.ForeColor = System.Drawing.Color.Red;
			this.statusLb.Location = new System.Drawing.Point(232, 72);
			this.statusLb.Name = "statusLb";
			this.statusLb.Size = new System.Drawing.Size(152, 23);
			this.statusLb.TabIndex = 2;
			// 
			// shortTermSpeedTB
			// 
			this.shortTermSpeedTB.Location = new System.Drawing.Point(216, 112);
			this.shortTermSpeedTB.Name = "shortTermSpeedTB";
			this.shortTermSpeedTB.Size = new System.Drawing.Size(176, 45);
			this.shortTermSpeedTB.TabIndex = 3;
			this.shortTermSpeedTB.Value = 5;
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(224, 152);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(160, 23);
			this.label3.TabIndex = 1;
			this.label3.Text = "slow           normal              fast";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// longTermSpeedTB
			// 
			this.longTermSpeedTB.Location = new System.Drawing.Point(216, 184);
			this.longTermSpeedTB.Name = "longTermSpeedTB";
			this.longTermSpeedTB.Size = new System.Drawing.Size(176, 45);
			this.longTermSpeedTB.TabIndex = 4;
			this.longTermSpeedTB.TickStyle = System.Windows.Forms.TickStyle.TopLeft;
			this.longTermSpeedTB.Value = 5;
			// 
			// PictureBox1
			// 
			this.PictureBox1.BackColor = System.Drawing.Color.Transparent;
			this.PictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("PictureBox1.Image")));
			this.PictureBox1.Location = new System.Drawing.Point(24, 16);
			this.PictureBox1.Name = "PictureBox1";
			this.PictureBox1.Size = new System.Drawing.Size(32, 32);
			this.PictureBox1.TabIndex = 13;
			this.PictureBox1.TabStop = false;
			// 
			// closeBt
			// 
			this.closeBt.Location = new System.Drawing.Point(312, 16);
			this.closeBt.Name = "closeBt";
			this.closeBt.TabIndex = 14;
			this.closeBt.Text = "Close";
			this.closeBt.Click += new System.EventHandler(this.closeBt_Click);
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(80, 16);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(152, 40);
			this.label4.TabIndex = 15;
			this.label4.Text = "Measure the congestion level of the network engine";
			// 
			// NetworkCongestionMeterForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(400, 238);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.closeBt);
			this.Controls.Add(this.PictureBox1);
			this.Controls.Add(this.longTermSpeedTB);
			this.Controls.Add(this.shortTermSpeedTB);
			this.Controls.Add(this.statusLb);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.lastRoundTrip);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.longTerm);
			this.Controls.Add(this.label3);
			this.Name = "NetworkCongestionMeterForm";
			this.Text = "NetworkCongestionMeter";
			((System.ComponentModel.ISupportInitialize)(this.shortTermSpeedTB)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.longTermSpeedTB)).EndInit();
			this.ResumeLayout(false);

		}

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public NetworkCongestionMeterForm(IAsynchLonNetworkDeviceEngine engine)
		{
            _engine = engine;

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            //
            // start is only possible if an engine has been passed
            //

            if (engine!=null)
            {
                _timer = new Timer();
                _timer.Interval=1000;
                _timer.Tick +=new EventHandler(_timer_Tick);
                _timer.Start();
                _lastRoundTrips =new long[MAX_SAMPLES];
                this.Closing += new System.ComponentModel.CancelEventHandler(this.NetworkCongestionMeterForm_Closing);
            }
        }

        private void _timer_Tick(object sender, EventArgs e)
        {
            // The tick and the completion event both touch the pending ID, timestamps and sample
            // buffer, so both take the same lock.
            lock(this)
            {
                try
                {
                    // semaphoro-like implementation.
                    // _pendingRequestID==-1 means we are ready to send a new request
                    // it becames different from -1 once a request as been sent, and its
                    // ID is assigned. in the event which signals the request has been
                    // successfully handled the ID is rested to cause a new request
                    // to be scheduled on next tick.
                
                    if (_pendingRequestID==-1)
                    {
                        // we can use the last sample received while a new request
                        // is processing to issue UI updates

                        _updateUI();

                        // just get ready for the further measure
                        // we take the time-stamp now, before to send the nop, because
                        // the latency of the request is actually related to the time nop
                        // request in put in the queue. 

                        _lastRequestTimeStamp =DateTime.Now;
                    
                        // send an nop condition, responding with nop response,
                        // we could choose the degree of deepness of the nop, but for this
                        // goal we just need to measure by appliying a nop action without
                        // data transferes.

                        _pendingRequestID=_engine.asynchNOP(new AsynchRequestEvent(_actionCompleted),NOPDeepth.TOUCH_DEVICE);
                        statusLb.Text="";
                    }
                    else
                    {
                        DateTime    now = DateTime.Now;
                        // Elapsed time of the still-outstanding request, measured from the moment
                        // it was queued.
                        TimeSpan    d   = now-_lastRequestTimeStamp;
                        
                        // if the request is taking more time to return than the last
                        // round trip measured then update and wait for the reception of the response.

                         if (d>_lastRoundTrip)
                         {
                             lastRoundTrip.Text="more than "+d.TotalMilliseconds;
                             _updateMeter(shortTermSpeedTB,d.TotalMilliseconds);

                             // update the long-term speed as well

                             long averageRoundTrip = (long)(_computeAverage()*MAX_SAMPLES + d.TotalMilliseconds) /(MAX_SAMPLES+1);
                             longTerm.Text=averageRoundTrip.ToString();
                             _updateMeter(longTermSpeedTB,averageRoundTrip);
                         }
                         // Shown on every tick that finds a request still pending, whether or not
                         // the meters moved.
                         statusLb.Text="Waiting..";
                     }
                }
                catch (Exception)
                {
                    // Any exception from the engine or the UI update lands here; the pending ID
                    // keeps whatever value it had, so if asynchNOP threw, the next tick tries
                    // again.
                    statusLb.Text="Engine Error!";
                }
            }
        }
        
        /// <summary>
        /// Completion callback for the NOP; stores the round trip in the ring buffer and clears the
        /// pending ID so the next tick sends again.
        /// </summary>
        public void _actionCompleted(object sender, long requestID, JALBERIO.Common.LongOperationResult opStatus, object eventParameters) 
        {
            DateTime    responseTimeStamp;

            lock(this)
            {
                // Only one request is ever outstanding, so the ID should match the one stored when
                // it was sent.
                System.Diagnostics.Debug.Assert(requestID==_pendingRequestID,"received an event not subscribed");

                // make the response time-stamp

                responseTimeStamp=DateTime.Now;

                // compute the last round trip and update indicators, short term in particular

                _lastRoundTrip=responseTimeStamp-_lastRequestTimeStamp;
                _lastRoundTrips[_lastSampleIndex]=(long)_lastRoundTrip.TotalMilliseconds;

                // index the next sample to overwrite

                _lastSampleIndex++;
                // Wraps the write index so the oldest of the MAX_SAMPLES slots is overwritten
                // next.
                if (_lastSampleIndex==MAX_SAMPLES) _lastSampleIndex=0;

                // ready for the next request

                _pendingRequestID=-1;
            }
        }
        /// <summary>
        /// Shows the last completed sample; called only when no request is pending.
        /// </summary>
        private void      _updateUI()
        {
            // UI update part for literal indicators and meters.
             
            lastRoundTrip.Text = ((long)_lastRoundTrip.TotalMilliseconds).ToString();
            _updateMeter(shortTermSpeedTB,_lastRoundTrip.TotalMilliseconds);

            longTerm.Text=_computeAverage().ToString();
            _updateMeter(longTermSpeedTB,_computeAverage());
        }

        private long _computeAverage()
        {
            long average=0;
            
            for (int i=0; i<MAX_SAMPLES;i++)
            {
                average+=_lastRoundTrips[i];                
            }
            // Integer division truncates, e.g. a sum of 1999 over 20 samples gives 99.
            return average/MAX_SAMPLES;                
        }

        // UI part
        private void _updateMeter(System.Windows.Forms.TrackBar tb,double msec)
        {
            // Maps milliseconds to the 0..10 trackbar scale, slowest at 0: over 120 s gives 0, 20
            // ms or less gives 10. Each threshold is exclusive, so exactly 100 ms gives 8.
            if (msec>120000)
                tb.Value=0;
            else if (msec>30000)
                tb.Value=1;
            else if (msec>10000)
                tb.Value=2;
            else if (msec>6000)
                tb.Value=3;
            else if (msec>1500)
                tb.Value=4;
            else if (msec>700)
                tb.Value=5;
            else if (msec>300)
                tb.Value=6;
            else if (msec>100)
                tb.Value=7;
            else if (msec>50)
                tb.Value=8;
            else if (msec>20)
                tb.Value=9;
            else 
                tb.Value=10;
        }

        /// <summary>
        /// Stops the timer so no tick runs against a closing form; subscribed only when a timer
        /// exists.
        /// </summary>
        private void NetworkCongestionMeterForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            _timer.Stop();
        }

        private void closeBt_Click(object sender, EventArgs e)
        {
            DialogResult=DialogResult.OK;
        }
	}
}
