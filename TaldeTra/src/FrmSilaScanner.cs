/*
 * Drives a document camera through native calls on TaldeTra. A live preview is drawn in one
 * picture box, a strip of saved captures in another, and capture options sit in a settings panel.
 * Devices arrive and leave through DEVCHANGECALLBACK, which keeps m_vDevice and the device combo
 * box index-aligned. Choosing a device fills the mode list, and choosing a mode fills the
 * resolution list. Opening a video enables the capture controls only once ATTACHCALLBAK reports it
 * attached, and Reset returns them to the closed state. Single, compound, timed and
 * motion-triggered shots and recordings write files under SavePath, and BtnSave_Click returns the
 * strip's file list in FilesPathDT before closing.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Timers;

using System.Windows.Forms;
namespace TaldeTra
{
    public partial class FrmSilaScanner : Form
    {
        /// <summary>
        /// Native handles returned by taldeTra.dll; IntPtr.Zero marks "not created". m_hVideo is
        /// replaced on each open and zeroed on close.
        /// </summary>
        private IntPtr m_hView;
        /// <summary>
        /// Thumbnail strip handle; its entries are the saved file paths that BtnSave_Click reads
        /// back.
        /// </summary>
        private IntPtr m_hThumb;
        /// <summary>
        /// Device handles in arrival order, kept index-aligned with selectDevice.Items: position i
        /// in one is position i in the other, so every add and remove must touch both.
        /// </summary>
        private List<IntPtr> m_vDevice;
        private IntPtr m_hVideo;
        /// <summary>
        /// Recorder handle, non-zero from a successful TalletraGlobal_CreatVideoCap until
        /// StopRecorde_Click or the next Recorde_Click destroys it.
        /// </summary>
        private IntPtr m_cap = IntPtr.Zero;
        /// <summary>
        /// First capture of a compound shot, held until the second capture is combined with it or
        /// compound mode is turned off; zero means no half is waiting.
        /// </summary>
        private IntPtr m_hImageTemp;
        /// <summary>
        /// Created anew each time openTimer is checked; null until the first time.
        /// </summary>
        private System.Timers.Timer timer;
        /// <summary>
        /// Default timer period in seconds; its only use is to seed edit_Timer.
        /// </summary>
        private int timer_value = 0;

        /// <summary>
        /// Filled by BtnSave_Click with one FilePath row per thumbnail, and left readable after the
        /// form closes.
        /// </summary>
        public System.Data.DataTable FilesPathDT { get; set; }
        public PrivaFen.MainLibalary.EvnolorLibalary OBJ = new PrivaFen.MainLibalary.EvnolorLibalary();
        public string ERR = "";
        /// <summary>
        /// Held in a field so the delegate stays reachable while the native side keeps its function
        /// pointer.
        /// </summary>
        private TALLETRA_DEVCHANGECALLBACK DevChangeCallBack;
        /// <summary>
        /// Replaced on each open and kept in a field for the same reason, since the view calls it
        /// after SelectVideo returns.
        /// </summary>
        private TALLETRA_ATTACHCALLBAK attachCallback;
        private TALLETRA_IDCARDCHANGECALLBACK IdcardReadCallBack;
        /// <summary>
        /// Set when taldeTra.dll is not installed: the form then lists no device and calls no driver
        /// function again.
        /// </summary>
        private bool driverMissing;
        public FrmSilaScanner()
        {
            InitializeComponent();
            m_hView = IntPtr.Zero;
            m_hThumb = IntPtr.Zero;
            m_hView = IntPtr.Zero;
            m_hImageTemp = IntPtr.Zero;
            m_vDevice = new List<IntPtr>();
            // The interval box starts at 5, so a timer started without editing fires every 5000
            // ms.
            timer_value = 5;
            edit_Timer.Text = timer_value.ToString();

            // Captures and recordings land in SilaScannerFiles beside the executable unless
            // SavePath is edited; the folder is created up front so the first save has a target.
            string pictureDir = Path.Combine(Application.StartupPath, "SilaScannerFiles");
            if (!Directory.Exists(pictureDir))
            {
                Directory.CreateDirectory(pictureDir);
            }
            SavePath.Text = pictureDir;
            try
            {
                // Only a missing library or entry point is absorbed here; any other failure from
                // init propagates out of the constructor.
                init();
            }
            catch (Exception ex) when (ex is DllNotFoundException || ex is EntryPointNotFoundException)
            {
                // From here on, FormClosing skips native teardown and BtnSave_Click returns an
                // empty list, while Reset leaves the controls in the closed state.
                driverMissing = true;
                Reset();
            }
        }

        public void init()
        {
            // The view and the thumbnail strip draw into the two picture boxes through their
            // window handles, so both controls must exist before this runs.
            m_hView = TaldeTra.TalletraGlobal_CreateView(eloamView.Handle, IntPtr.Zero, 0);
            m_hThumb = TaldeTra.TalletraGlobal_CreateThumbnail(eloamThumbnail.Handle, IntPtr.Zero, 0);
            DevChangeCallBack = new TALLETRA_DEVCHANGECALLBACK(DEVCHANGECALLBACK);
            // Device arrivals and removals are reported through DEVCHANGECALLBACK, which fills
            // m_vDevice and the device list; the form's handle goes along with the callback.
            TaldeTra.TalletraGlobal_InitDevs(DevChangeCallBack, this.Handle);
            // A recorder initialisation failure is only reported, and construction continues.
            if (1 != TaldeTra.TalletraGlobal_VideoCapInit())
            {
                MessageBox.Show("Failed to initialize video recording.！");
            }

            if (1 != TaldeTra.TalletraGlobal_InitBarcode())
            {
                barcode.Enabled = false;
            }
            else
            {
                barcode.Enabled = true;
            }
            TaldeTra.TalletraGlobal_InitFaceDetect();
            // Every control is left in the no-video state until a device is opened.
            Reset();
        }

        /// <summary>
        /// Only type 1 notifications are handled. For those, dbt 1 adds the device at idx to both
        /// parallel lists, and dbt 2 finds the list entry whose device index equals idx and removes
        /// it from both.
        /// </summary>
        public void DEVCHANGECALLBACK(int type, int idx, int dbt, IntPtr userData)
        {
            if (1 != type)
            {
                return;
            }
            if (1 == dbt)
            {
                // The new handle is appended, so its list position matches the combo entry added
                // below.
                IntPtr device = TaldeTra.TalletraGlobal_CreateDevice(1, idx);
                m_vDevice.Add(device);
                IntPtr devName = TaldeTra.TalletraDevice_GetFriendlyName(device);
                string name = Marshal.PtrToStringAuto(devName);
                selectDevice.Items.Add(name);
                // The name is copied into a managed string before the native string is destroyed.
                TaldeTra.TalletraGlobal_DestroyString(devName);
                // The first device becomes the selection; later arrivals leave the current choice
                // alone.
                if (-1 == selectDevice.SelectedIndex)
                {
                    selectDevice.SelectedIndex = 0;
                }
                // Rebuilds modes and resolutions for the current selection. For the first device,
                // setting SelectedIndex has already raised the event, so this repeats the same
                // rebuild.
                selectDevice_SelectedIndexChanged(new object(), new EventArgs());
            }
            else if (2 == dbt)
            {
                // Maps the native index idx back to a list position; it stays -1 when no listed
                // device has that index, and then nothing is removed.
                int numTemp = -1;
                int numCnt = m_vDevice.Count;
                for (int i = 0; i < numCnt; ++i)
                {
                    if (idx == TaldeTra.TalletraDevice_GetIndex(m_vDevice[i]))
                    {
                        numTemp = i;
                        break;
                    }
                }

                if (-1 == numTemp)
                {
                    return;
                }

                // TalletraVideo_GetDevice hands back a device reference that this method releases
                // right after the comparison.
                IntPtr video = TaldeTra.TalletraVideo_GetDevice(m_hVideo);
                // If the departing device is the one being previewed, the video is closed before
                // its handle goes away.
                if (m_vDevice[numTemp] == video)
                {
                    closeVideo_Click(new object(), new EventArgs());
                }
                TaldeTra.TalletraDevice_Release(video);

                // The same position is removed from both lists to keep them aligned.
                TaldeTra.TalletraDevice_Release(m_vDevice[numTemp]);
                m_vDevice.RemoveAt(numTemp);
                selectDevice.Items.RemoveAt(numTemp);
                // If the removal left no selection, the text is cleared. The first remaining
                // device is then selected, or, with none left, the mode and resolution lists are
                // emptied.
                if (-1 == selectDevice.SelectedIndex)
                {
                    selectDevice.Text = null;
                    if (0 == m_vDevice.Count)
                    {
                        selectMode.Items.Clear();
                        selectResolution.Items.Clear();
                    }
                    else
                    {
                        selectDevice.SelectedIndex = 0;
                    }
                }
            }
        }
        private void closeVideo_Click(object sender, EventArgs e)
        {
            // Clears the view's overlay text, then releases the video and zeroes the handle, so
            // later handlers see no video.
            TaldeTra.TalletraView_SetText(m_hView, null, 0);
            TaldeTra.TalletraVideo_Release(m_hVideo);
            m_hVideo = IntPtr.Zero;
            // Reset unchecks the option boxes, which raises their CheckedChanged handlers, so
            // compound mode and the timer are also turned off through those handlers.
            Reset();
            TaldeTra.TalletraImage_Release(m_hImageTemp);
            m_hImageTemp = IntPtr.Zero;
            if (timer != null)
            {
                timer.Stop();
                timer.Enabled = false;
            }
            // Reset disabled the interval box; it is re-enabled here so a new period can be typed
            // while no video is open.
            edit_Timer.Enabled = true;

        }

        /// <summary>
        /// Puts the controls into the closed-video state. Device, mode and resolution choice and
        /// Open are available, and the capture and processing controls are disabled. The rectify,
        /// background, auto, timer and compound boxes are also unchecked.
        /// </summary>
        public void Reset()
        {
            selectDevice.Enabled = true;
            selectResolution.Enabled = true;
            selectMode.Enabled = true;
            openVideo.Enabled = true;
            closeVideo.Enabled = false;
            turnLeft.Enabled = false;
            turnRight.Enabled = false;
            exchangeLeftRight.Enabled = false;
            exchangeUpDown.Enabled = false;                 
            openProperty.Enabled = false;                        
            rectify.Enabled = false;
            rectify.Checked = false;
            removeGround.Enabled = false;
            removeGround.Checked = false;
            autoShoot.Enabled = false;
            autoShoot.Checked = false;
            openTimer.Enabled = false;
            openTimer.Checked = false;
            edit_Timer.Enabled = false;
            compoundShoot.Enabled = false;
            compoundShoot.Checked = false;
            SavePath.Enabled = false;
            shoot.Enabled = false;
            barcode.Enabled = false;
        }

        /// <summary>
        /// Packs a color as 0x00BBGGRR, with red in the low byte. For example, RGB(255, 255, 255)
        /// is 0xFFFFFF and RGB(255, 0, 0) is 0x0000FF.
        /// </summary>
        public uint RGB(uint r, uint g, uint b)
        {
            return ((b << 16) | (g << 8) | r);
        }

        private void openVideo_Click(object sender, EventArgs e)
        {            
            // A mode must be selected, since SelectedItem is dereferenced below; the resolution
            // position is passed on as it stands.
            int deviceIdx = selectDevice.SelectedIndex;
            int resIdx = selectResolution.SelectedIndex;
            string modeStr = selectMode.SelectedItem.ToString();
            int modeInt;
            // Mode codes 1, 2 and 4 are the same bits that selectDevice_SelectedIndexChanged tests
            // in the device subtype, so both mappings must change together.
            if (modeStr == "YUY2")
            {
                modeInt = 1;
            }
            else if (modeStr == "MJPG")
            {
                modeInt = 2;
            }
            else if (modeStr == "UYVY")
            {
                modeInt = 4;
            }
            else
            {
                modeInt = -1;
            }

            if (-1 != deviceIdx)
            {
                // Any earlier video is released before a new one replaces m_hVideo.
                TaldeTra.TalletraVideo_Release(m_hVideo);
                IntPtr device = m_vDevice[deviceIdx];


                // resIdx is the position in selectResolution, which
                // selectMode_SelectedIndexChanged fills in the device's own order for this mode.
                m_hVideo = TaldeTra.TalletraDevice_CreateVideo(device, resIdx, modeInt, null, IntPtr.Zero, null, IntPtr.Zero, 0, 2);

                attachCallback = new TALLETRA_ATTACHCALLBAK(ATTACHCALLBAK);
                TaldeTra.TalletraView_SelectVideo(m_hView, m_hVideo, attachCallback, this.Handle);
                TaldeTra.TalletraView_SetText(m_hView, "Opening video, please wait....", RGB(255, 255, 255));
                // Only the choice controls are locked here; the capture and processing controls
                // stay disabled until ATTACHCALLBAK reports the video attached.
                selectDevice.Enabled = false;
                selectResolution.Enabled = false;
                selectMode.Enabled = false;
                openVideo.Enabled = false;
                closeVideo.Enabled = true;
            }
        }



        /// <summary>
        /// Called by the view when a video attaches. Only the event with both ids 0 unlocks the
        /// controls, and that same event rotates the preview left once, so a freshly opened video
        /// starts rotated.
        /// </summary>
        public void ATTACHCALLBAK(IntPtr video, int videoId, IntPtr view, int viewId, IntPtr userData)
        {
            if (0 == videoId && 0 == viewId)
            {
                openVideo.Enabled = false;
                closeVideo.Enabled = true;
                turnLeft.Enabled = true;
                turnRight.Enabled = true;
                exchangeLeftRight.Enabled = true;
                exchangeUpDown.Enabled = true;                 
                openProperty.Enabled = true;                        
                rectify.Enabled = true;
                removeGround.Enabled = true;
                autoShoot.Enabled = true;
                openTimer.Enabled = true;
                edit_Timer.Enabled = true;
                compoundShoot.Enabled = true;
                SavePath.Enabled = true;
                shoot.Enabled = true;
                barcode.Enabled = true;

                TaldeTra.TalletraVideo_RotateLeft(m_hVideo);
            }
        }
        /// <summary>
        /// Rebuilds the mode list from the device subtype bits: bit 1 gives YUY2, bit 2 MJPG and
        /// bit 4 UYVY. For example, subtype 3 lists YUY2 and MJPG.
        /// </summary>
        private void selectDevice_SelectedIndexChanged(object sender, EventArgs e)
        {
            selectMode.Items.Clear();            
            int deviceIdx = selectDevice.SelectedIndex;
            if (-1 != deviceIdx)
            {
                IntPtr device = m_vDevice[deviceIdx];
                int subtype = TaldeTra.TalletraDevice_GetSubtype(device);
                if (0 != (subtype & 1))
                {
                    selectMode.Items.Add("YUY2");
                }
                if (0 != (subtype & 2))
                {
                    selectMode.Items.Add("MJPG");
                }
                if (0 != (subtype & 4))
                {
                    selectMode.Items.Add("UYVY");
                }
                // Devices whose Talletra type is not 1 and that support MJPG start at MJPG. All
                // others start at the first listed mode.
                if (1 != TaldeTra.TalletraDevice_GetTalletraType(device)
                    && 0 != (subtype & 2))
                {
                    // IndexOf finds MJPG's position, which is 1 when YUY2 is also listed and 0
                    // otherwise.
                    selectMode.SelectedIndex = selectMode.Items.IndexOf("MJPG");
                }
                else
                {
                    selectMode.SelectedIndex = 0;
                }
                // Called directly so the resolution list follows the new mode even when the
                // selected index did not change.
                selectMode_SelectedIndexChanged(new object(), new EventArgs());                  
                openVideo.Enabled = true;
            }
            else
            {
                openVideo.Enabled = false;
            }
        }

        /// <summary>
        /// Lists resolutions for the chosen mode as "width * height", in the device's own order.
        /// The list index is passed straight to TalletraDevice_CreateVideo as the resolution index, so
        /// the order must not change.
        /// </summary>
        private void selectMode_SelectedIndexChanged(object sender, EventArgs e)
        {                
            selectResolution.Items.Clear();
            int deviceIdx = selectDevice.SelectedIndex;
            if (-1 != deviceIdx)
            {
                IntPtr device = m_vDevice[deviceIdx];
                int modeInt = -1;
                string modeStr = selectMode.SelectedItem.ToString();
                if (modeStr == "YUY2")
                {
                    modeInt = 1;
                }
                else if (modeStr == "MJPG")
                {
                    modeInt = 2;
                }
                else if (modeStr == "UYVY")
                {
                    modeInt = 4;
                }
                else
                {
                    modeInt = -1;
                }

                if (-1 != modeInt)
                {
                    int count = TaldeTra.TalletraDevice_GetResolutionCountEx(device, modeInt);
                    for (int i = 0; i < count; ++i)
                    {
                        int width = TaldeTra.TalletraDevice_GetResolutionWidthEx(device, modeInt, i);
                        int height = TaldeTra.TalletraDevice_GetResolutionHeightEx(device, modeInt, i);
                        // For example, a width of 1600 and a height of 1200 show as "1600 * 1200".
                        string resolution = width.ToString() + " * " + height.ToString();
                        selectResolution.Items.Add(resolution);
                    }
                    // The device's first resolution for this mode becomes the default.
                    selectResolution.SelectedIndex = 0;
                }
            }          
        }

        /// <summary>
        /// Teardown order: the video is closed first, then each device is released, then the global
        /// subsystems are deinitialised. TalletraGlobal_DeinitDevs runs last because the earlier
        /// releases use device handles.
        /// </summary>
        private void Form1_FormClosing(object sender, FormClosingEventArgs e)
        {
            // With the library missing, each native call below would throw again during close.
            if (driverMissing) return;
            //Close Video
            closeVideo_Click(new object(), new EventArgs());

            int length = m_vDevice.Count;
            for (int i = 0; i < length; ++i)
            {
                // Releases the handles this form took in DEVCHANGECALLBACK.
                TaldeTra.TalletraDevice_Release(m_vDevice[i]);
            }
            TaldeTra.TalletraGlobal_DeinitFaceDetect();
            TaldeTra.TalletraThumbnail_Release(m_hThumb);
            TaldeTra.TalletraView_Release(m_hView);
            TaldeTra.TalletraGlobal_DeinitBarcode();
            TaldeTra.TalletraGlobal_DeinitDevs();
        }


        /// <summary>
        /// This and the next three buttons each apply one transform to the open video. They are
        /// enabled only between ATTACHCALLBAK and Reset.
        /// </summary>
        private void turnLeft_Click(object sender, EventArgs e)
        {
            TaldeTra.TalletraVideo_RotateLeft(m_hVideo);
        }

        private void turnRight_Click(object sender, EventArgs e)
        {
            TaldeTra.TalletraVideo_RotateRight(m_hVideo);
        }

        private void exchangeLeftRight_Click(object sender, EventArgs e)
        {
            TaldeTra.TalletraVideo_Mirror(m_hVideo);
        }

        private void exchangeUpDown_Click(object sender, EventArgs e)
        {
            TaldeTra.TalletraVideo_Flip(m_hVideo);
        }

        private void openProperty_Click(object sender, EventArgs e)
        {
            // The device reference from the video is released once the property dialog call
            // returns.
            IntPtr dev = TaldeTra.TalletraVideo_GetDevice(m_hVideo);
            TaldeTra.TalletraDevice_ShowProperty(dev, this.Handle);
            TaldeTra.TalletraDevice_Release(dev);
        }

        private void rectify_CheckedChanged(object sender, EventArgs e)
        {
            if (rectify.Checked)
            {
                TaldeTra.TalletraVideo_EnableDeskew(m_hVideo, 0, 0);
            }
            else
            {
                TaldeTra.TalletraVideo_DisableDeskew(m_hVideo);
            }
        }

        private void removeGround_CheckedChanged(object sender, EventArgs e)
        {
            if (removeGround.Checked)
            {
                TaldeTra.TalletraVideo_EnableDelBkColor(m_hVideo, 0);
            }
            else
            {
                TaldeTra.TalletraVideo_DisableDelBkColor(m_hVideo);
            }
        }

        /// <summary>
        /// Motion-detection callback: each trigger runs the same capture as the shoot button,
        /// including compound handling.
        /// </summary>
        public void MOVEDETECCALLBACK(IntPtr video, int id, IntPtr userData)
        {
            shoot_Click(new object(), new EventArgs());
        }

        private void autoShoot_CheckedChanged(object sender, EventArgs e)
        {
            if (autoShoot.Checked)
            {
                TALLETRA_MOVEDETECCALLBACK SoftMoveDetecCallback = new TALLETRA_MOVEDETECCALLBACK(MOVEDETECCALLBACK);
                TaldeTra.TalletraVideo_EnableMoveDetec(m_hVideo, 0, SoftMoveDetecCallback, this.Handle);
            }
            else
            {
                TaldeTra.TalletraVideo_DisableMoveDetec(m_hVideo);
            }
        }

        /// <summary>
        /// Captures one frame from the open video and saves it as a JPEG under SavePath. A zero
        /// frame handle means nothing is captured and nothing happens.
        /// </summary>
        private void shoot_Click(object sender, EventArgs e)
        {
            IntPtr image = TaldeTra.TalletraVideo_CreateImage(m_hVideo, 0, m_hView);
            if (IntPtr.Zero != image)
            {
                string timeFlag = DateTime.Now.ToString("yyyyMMddHHmmss", System.Globalization.DateTimeFormatInfo.InvariantInfo);
                // The name is a 14-digit timestamp to the second, so two captures within one
                // second share a name.
                string pathfileName = this.SavePath.Text + "//" + timeFlag + ".jpg";
                if (compoundShoot.Checked)
                {
                    // First half: the frame is kept in m_hImageTemp and not released here, since
                    // the second capture needs it.
                    if (IntPtr.Zero == m_hImageTemp)
                    {
                        m_hImageTemp = image;
                        MessageBox.Show("<Synthesizing photo, please switch to the second one.>");
                        return;
                    }
                    else
                    {
                        IntPtr newImage;
                        int widthTemp = TaldeTra.TalletraImage_GetWidth(m_hImageTemp);
                        int widthImage = TaldeTra.TalletraImage_GetWidth(image);
                        // The canvas takes the wider width and the summed height. For example, a
                        // 2000x1500 first image and a 1800x1200 second image give a 2000x2700
                        // canvas.
                        int width = widthTemp > widthImage ? widthTemp : widthImage;
                        int heightTemp = TaldeTra.TalletraImage_GetHeight(m_hImageTemp);
                        int heightImage = TaldeTra.TalletraImage_GetHeight(image);
                        int height = heightTemp + heightImage;
                        newImage = TaldeTra.TalletraGlobal_CreateImage(width, height, 3);
                        if (IntPtr.Zero != newImage)
                        {
                            // The first image is copied full size to the top-left; in the example,
                            // the rect is (0, 0, 2000, 1500).
                            IntPtr newRect = TaldeTra.TalletraGlobal_CreateRect(0, 0, widthTemp, heightTemp);
                            IntPtr tempRect = TaldeTra.TalletraGlobal_CreateRect(0, 0, widthTemp, heightTemp);
                            TaldeTra.TalletraImage_Blend(newImage, newRect, m_hImageTemp, tempRect, 0, 0);
                            TaldeTra.TalletraRect_Release(newRect);
                            TaldeTra.TalletraRect_Release(tempRect);

                            // The second image goes below the first, starting at y = heightTemp;
                            // in the example, the rect is (0, 1500, 1800, 1200).
                            newRect = TaldeTra.TalletraGlobal_CreateRect(0, heightTemp, widthImage, heightImage);
                            tempRect = TaldeTra.TalletraGlobal_CreateRect(0, 0, widthImage, heightImage);
                            TaldeTra.TalletraImage_Blend(newImage, newRect, image, tempRect, 0, 0);
                            TaldeTra.TalletraRect_Release(newRect);
                            TaldeTra.TalletraRect_Release(tempRect);

                            // Only a successful save adds the combined file to the thumbnail
                            // strip.
                            if (1 == TaldeTra.TalletraImage_Save(newImage, pathfileName, 0))
                            {
                                TaldeTra.TalletraThumbnail_Add(m_hThumb, pathfileName);
                            }
                            TaldeTra.TalletraImage_Release(newImage);
                        }
                    }
                    // Both halves are released and the pair is reset whether or not the canvas
                    // could be created, so the next capture starts a new pair.
                    TaldeTra.TalletraImage_Release(m_hImageTemp);
                    m_hImageTemp = IntPtr.Zero;
                    TaldeTra.TalletraImage_Release(image);
                }
                else
                {
                    // Single mode: the capture effect, the thumbnail entry and the barcode check
                    // all depend on the save returning 1.
                    if (1 == TaldeTra.TalletraImage_Save(image, pathfileName, 0))
                    {
                        TaldeTra.TalletraView_PlayCaptureEffect(m_hView);
                        TaldeTra.TalletraThumbnail_Add(m_hThumb, pathfileName);
                        if (barcode.Checked)
                        {
                            // Barcodes are read from the captured image and each result is shown
                            // on its own line; a count of 0 reports failure.
                            TaldeTra.TalletraGlobal_DiscernBarcode(image);
                            int count = TaldeTra.TalletraGlobal_GetBarcodeCount();
                            if (count > 0)
                            {
                                string barcodeString = "";
                                for (int i = 0; i < count; ++i)
                                {
                                    barcodeString += TaldeTra.TalletraGlobal_GetBarcodeData(i) + "\r\n";
                                }

                                MessageBox.Show(barcodeString);
                            }
                            else
                            {
                                MessageBox.Show("Failed to recognize the barcode.");
                            }
                        }
                    }
                    // The frame is released on every single-mode path, saved or not.
                    TaldeTra.TalletraImage_Release(image);
                }
            }
        }

        /// <summary>
        /// Checking the box starts a new timer with the typed period in seconds; for example, "5"
        /// gives an interval of 5000 ms. The interval box stays locked while the timer runs.
        /// </summary>
        private void openTimer_CheckedChanged(object sender, EventArgs e)
        {
            if (openTimer.Checked)
            {
                edit_Timer.Enabled = false;
                timer = new System.Timers.Timer();
                timer.Enabled = true;
                timer.Interval =(Convert.ToUInt32(edit_Timer.Text) * 1000);
                timer.Elapsed += new System.Timers.ElapsedEventHandler(timer_Elapsed);
            }
            else
            {
                // Unchecking stops the current timer and unlocks the period box.
                timer.Stop();
                timer.Enabled = false;
                edit_Timer.Enabled = true;
            }
        }

        /// <summary>
        /// Each elapsed period takes one shot through shoot_Click.
        /// </summary>
        private void timer_Elapsed(object sender, ElapsedEventArgs e)
        {
            shoot_Click(sender, e);
        }

        /// <summary>
        /// Accepts positive whole numbers of up to five digits, the box's MaxLength. Zero, an empty
        /// box, a minus sign or letters show a message and reset the text to 5, which raises this
        /// handler again with a valid value.
        /// </summary>
        private void edit_Timer_TextChanged(object sender, EventArgs e)
        {
            try
            {
                uint uiInterval = Convert.ToUInt32(edit_Timer.Text);
                if (0 == uiInterval)
                {
                    MessageBox.Show("Please enter a positive integer.");
                    edit_Timer.Text = "5";
                }
            }
            catch (Exception exception)
            {
                MessageBox.Show("Please enter a positive integer.");
                edit_Timer.Text = "5";
                return;
            }
        }

        /// <summary>
        /// Leaving compound mode while a first half is waiting releases that half, so turning the
        /// mode back on starts a fresh pair.
        /// </summary>
        private void compoundShoot_CheckedChanged(object sender, EventArgs e)
        {
            if (!compoundShoot.Checked
                && IntPtr.Zero != m_hImageTemp)
            {
                TaldeTra.TalletraImage_Release(m_hImageTemp);
                m_hImageTemp = IntPtr.Zero;
            }
        }

        /// <summary>
        /// Starts recording the open video to an .avi under SavePath, replacing any recorder
        /// already present.
        /// </summary>
        private void Recorde_Click(object sender, EventArgs e)
        {
            if (IntPtr.Zero != m_hVideo)
            {
                int width = TaldeTra.TalletraVideo_GetWidth(m_hVideo);
                int height = TaldeTra.TalletraVideo_GetHeight(m_hVideo);
                // 1,920,000 is 1600 x 1200 pixels. A 1600x1200 video passes without asking, while
                // 2592x1944 (5,038,848 pixels) prompts.
                if (width * height > 1920000)
                {
                    var result = MessageBox.Show("When the video resolution is less than 2 megapixels, the recording quality is optimal. It is recommended to switch to 1600x1200 or a similar resolution before continuing video recording.",
                        "Video recording.", MessageBoxButtons.YesNo);
                    // Yes cancels so the user can switch resolution; No records anyway with a
                    // requested 1600x1200 frame size.
                    if (result == System.Windows.Forms.DialogResult.Yes)
                    {
                        return;
                    }
                    else
                    {
                        width = 1600;
                        height = 1200;
                    }
                }
                // A recorder left from a previous start is stopped and destroyed before the new
                // one is created.
                if (IntPtr.Zero != m_cap)
                {
                    TaldeTra.TalletraGlobal_VideoCapStop(m_cap);
                    TaldeTra.TalletraGlobal_DestroyVideoCap(m_cap);
                    m_cap = IntPtr.Zero;
                }
                m_cap = TaldeTra.TalletraGlobal_CreatVideoCap();
                if (IntPtr.Zero == m_cap)
                {
                    MessageBox.Show("Failed to create the Video recording object.");
                    return;
                }

                // The first audio device is used when any exists; otherwise -1 goes in its place.
                int audioDevOn = -1;
                int audioDevCount = TaldeTra.TalletraGlobal_VideoCapGetAudioDevNum();
                if (audioDevCount > 0)
                {
                    audioDevOn = 0;
                }

                string timeFlag = DateTime.Now.ToString("yyyyMMddHHmmss", System.Globalization.DateTimeFormatInfo.InvariantInfo);
                string fileName = this.SavePath.Text + "//" + timeFlag + ".avi";
                // Each step must return 1. On failure the message is shown and the recorder stays
                // in m_cap, so Stop video or the next start destroys it.
                if (1 != TaldeTra.TalletraGlobal_VideoCapPreCap(m_cap, fileName, audioDevOn, 15, 1, width, height, 1))
                {
                    MessageBox.Show("Video recording preprocessing failed.");
                    return;
                }
                if (1 != TaldeTra.TalletraGlobal_VideoCapAddVideoSrc(m_cap, m_hVideo))
                {
                    MessageBox.Show("Failed to add the video source.");
                    return;
                }
                if (1 != TaldeTra.TalletraGlobal_VideoCapStart(m_cap))
                {
                    MessageBox.Show("Failed to start video recording.");
                    return;
                }
                MessageBox.Show("Starting video recording.");
            }
        }

        private void StopRecorde_Click(object sender, EventArgs e)
        {
            // Needs both an open video and a recorder; otherwise the click does nothing.
            if (IntPtr.Zero != m_hVideo
                && IntPtr.Zero != m_cap)
            {
                TaldeTra.TalletraGlobal_VideoCapStop(m_cap);
                TaldeTra.TalletraGlobal_DestroyVideoCap(m_cap);
                m_cap = IntPtr.Zero;
                MessageBox.Show("Video recording has been stopped.");
            }
        }

        /// <summary>
        /// Reads an ID card synchronously. Fields 0 to 17 are listed one per line, then fields 19,
        /// 25 and 26 are appended with no separators, and the card photo is saved over IDCard.jpg.
        /// Once init succeeds, the reader is deinitialised whether or not the read succeeded.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            string pictureDir = Path.Combine(Application.StartupPath, "SilaScannerFiles");
            if (!Directory.Exists(pictureDir))
            {
                Directory.CreateDirectory(pictureDir);
            }
            if (1 > TaldeTra.TalletraGlobal_InitIdCard(null, IntPtr.Zero))
            {
                MessageBox.Show("Failed to initialize the second-generation ID card. Please check if the second-generation ID card reading mode is enabled or if the second-generation ID card driver is installed!");
                return;
            }
            if (1 == TaldeTra.TalletraGlobal_ReadIdCard())
            {
                string cardInfo = "";
                for (int i = 0; i < 18; ++i)
                {
                    cardInfo += TaldeTra.TalletraGlobal_GetIdCardData(i) + "\r\n";
                }
                cardInfo += TaldeTra.TalletraGlobal_GetIdCardData(19);
                cardInfo += TaldeTra.TalletraGlobal_GetIdCardData(25);
                cardInfo += TaldeTra.TalletraGlobal_GetIdCardData(26);
                IntPtr idCardImage = TaldeTra.TalletraGlobal_GetIdCardImage(1);
                TaldeTra.TalletraImage_Save(idCardImage, pictureDir + "\\IDCard.jpg", 0);
                TaldeTra.TalletraImage_Release(idCardImage);
                MessageBox.Show(cardInfo);
            }
            else
            {
                MessageBox.Show("Failed to start the second-generation ID card reader.！");
            }
            TaldeTra.TalletraGlobal_DeinitIdCard();
        }

        /// <summary>
        /// Read-completion callback: on ret 1 it shows fields 0 to 16 and saves the photo as
        /// IDCard.jpg; any other ret only ensures the folder exists.
        /// </summary>
        private void IDCARDREADCALLBACK(int ret, IntPtr userData)
        {
            string pictureDir = Path.Combine(Application.StartupPath, "SilaScannerFiles");
            if (!Directory.Exists(pictureDir))
            {
                Directory.CreateDirectory(pictureDir);
            }
            if (1 != ret)
            {
                return;
            }
            string cardInfo = "";
            for (int i = 0; i < 17; ++i)
            {
                cardInfo += TaldeTra.TalletraGlobal_GetIdCardData(i) + "\r\n";
            }
            IntPtr idCardImage = TaldeTra.TalletraGlobal_GetIdCardImage(1);
            TaldeTra.TalletraImage_Save(idCardImage, pictureDir + "\\IDCard.jpg", 0);
            TaldeTra.TalletraImage_Release(idCardImage);
            MessageBox.Show(cardInfo);
        }

        private void checkBox1_CheckedChanged(object sender, EventArgs e)
        {
            if (rectify.Checked)
            {
                TaldeTra.TalletraGlobal_EnableFaceRectCrop(m_hVideo, 1);
            }
            else
            {
                TaldeTra.TalletraGlobal_DisableFaceRectCrop(m_hVideo);
            }
        }

        /// <summary>
        /// Reads the ID card, then compares its photo with a fresh frame from the open video using
        /// face detection and shows the similarity as a number. The card photo is kept to the end,
        /// so it is released after the comparison whichever branch ran.
        /// </summary>
        private void button2_Click(object sender, EventArgs e)
        {
            IntPtr idCardImage = IntPtr.Zero;
            if (1 == TaldeTra.TalletraGlobal_InitIdCard(null, IntPtr.Zero))
            {
                if (1 == TaldeTra.TalletraGlobal_ReadIdCard())
                {
                    string cardInfo = "";
                    for (int i = 0; i < 17; ++i)
                    {
                        cardInfo += TaldeTra.TalletraGlobal_GetIdCardData(i) + "\r\n";
                    }
                    idCardImage = TaldeTra.TalletraGlobal_GetIdCardImage(1);
                    MessageBox.Show(cardInfo);
                }
                else
                {
                    MessageBox.Show("Failed to start the second-generation ID card reader.！");
                }
                TaldeTra.TalletraGlobal_DeinitIdCard();
            }
            else
            {
                MessageBox.Show("Failed to initialize the second-generation ID card. Please check if the second-generation ID card reading mode is enabled or if the second-generation ID card driver is installed!");
            }

            if (IntPtr.Zero != m_hVideo)
            {
                TaldeTra.TalletraGlobal_EnableFaceRectCrop(m_hVideo, 1);
                IntPtr image = TaldeTra.TalletraVideo_CreateImage(m_hVideo, 0, m_hView);
                if (IntPtr.Zero != idCardImage)
                {
                    int result = TaldeTra.TalletraGlobal_DiscernFaceDetect(idCardImage, image);
                    TaldeTra.TalletraImage_Release(image);
                    MessageBox.Show("" + "The similarity is:" + result + "(The range is from 0 to 100, and it is generally considered a successful match if the similarity is greater than 50.)");
                }
                else
                {
                    MessageBox.Show("Please turn on the secondary camera.");
                }
            }
            if (IntPtr.Zero != idCardImage)
            {
                TaldeTra.TalletraImage_Release(idCardImage);
            }
        }

        /// <summary>
        /// Shows the serial number string returned by the library.
        /// </summary>
        private void button3_Click(object sender, EventArgs e)
        {
            MessageBox.Show(TaldeTra.TalletraDevice_GetSonixSerialNumberNEW());
        }

        /// <summary>
        /// Selects the second listed device and opens it right away. Setting the index raises
        /// selectDevice_SelectedIndexChanged, which fills modes and resolutions before
        /// openVideo_Click reads them. With fewer than two devices the index assignment throws, and
        /// the message is shown instead.
        /// </summary>
        private void FrmSilaScanner_Load(object sender, EventArgs e)
        {
            try
            {
                selectDevice.SelectedIndex = 1;
                openVideo_Click(null, null);

            }
            catch (Exception ex)
            {
                DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "Sila Scanner", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Shows or hides the settings panel, which starts hidden.
        /// </summary>
        private void BtnMoreSetting_Click(object sender, EventArgs e)
        {
            if (groupControlSetting.Visible == false)
            {
                groupControlSetting.Visible = true;
            }
            else
            {
                groupControlSetting.Visible = false;
            }
        }

        /// <summary>
        /// Collects the thumbnail strip's file names, in strip order, into a one-column table and
        /// closes the form. With the library missing, the table is empty.
        /// </summary>
        private void BtnSave_Click(object sender, EventArgs e)
        {
            FilesPathDT = new System.Data.DataTable();
            FilesPathDT.Columns.Add("FilePath", typeof(string));
            var ThembCount = driverMissing ? 0 : TaldeTra.TalletraThumbnail_GetCount(m_hThumb);
            for (int i = 0; i < ThembCount; i++)
            {
                string FileName = TaldeTra.TalletraThumbnail_GetFileName(m_hThumb, i);
                FilesPathDT.Rows.Add(FileName);
            }
            Close();
        }
    }
}
