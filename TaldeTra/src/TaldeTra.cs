/*
 * Declares the managed entry points into the native taldeTra.dll for devices, live video, views,
 * thumbnails, images, barcode, face detection, ID-card and card-reader reading, and video-capture
 * recording. Native objects cross only as IntPtr handles: a create call yields a handle, and the
 * per-kind calls take it as their first argument. Text crosses as marshalled string parameters, as
 * string returns freed by the marshaller, or as raw pointers. The declarations pair Init and
 * Deinit calls for each subsystem, and the work calls for that subsystem sit between them.
 * Delegates handed to native code must be kept referenced on the managed side, as the member notes
 * say.
 */
using System;
using System.Runtime.InteropServices;

namespace TaldeTra
{
    /// <summary>
    /// Static P/Invoke surface over taldeTra.dll. Every IntPtr returned here is a native handle
    /// owned by the caller; each kind has its own release call (TalletraImage_Release,
    /// TalletraVideo_Release, TalletraView_Release, TalletraRect_Release,
    /// TalletraThumbnail_Release, TalletraDevice_Release), so a handle must go back through the
    /// matching one.
    /// </summary>
    public class TaldeTra
    {
        /// <summary>
        /// Frees a text pointer that was kept as IntPtr and not marshalled to string. Copy the text
        /// out first, because the pointer must not be read after this call.
        /// </summary>
        [DllImport("taldeTra.dll", CharSet = CharSet.Unicode)]
        public static extern int TalletraGlobal_DestroyString(IntPtr str);

        /// <summary>
        /// Declarations without a CallingConvention use the platform default, Winapi, which is
        /// StdCall on 32-bit Windows, while those marked Cdecl use Cdecl. On 64-bit there is one
        /// convention, but on x86 each declaration must match how its export was built.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern IntPtr TalletraGlobal_CreateImage(int width, int height, int channels);

        /// <summary>
        /// The arguments are x, y, width and height, not two corner points. The handle is the rect
        /// argument of CreateView, CreateThumbnail and TalletraImage_Blend.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern IntPtr TalletraGlobal_CreateRect(int x, int y, int width, int height);

        /// <summary>
        /// hWnd is passed straight through as a native window handle, for example a WinForms
        /// Control.Handle. The returned view is what TalletraView_SelectVideo and
        /// TalletraVideo_CreateImage take.
        /// </summary>
        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern IntPtr TalletraGlobal_CreateView(IntPtr hWnd, IntPtr rect, int flag);

        /// <summary>
        /// Takes the same window and rect arguments as CreateView, but uses the default calling
        /// convention instead of Cdecl. The TalletraThumbnail_* calls take the handle it returns.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern IntPtr TalletraGlobal_CreateThumbnail(IntPtr hWnd, IntPtr rect, int flag);

        /// <summary>
        /// The delegate passed here is called back from native code after this call returns, so the
        /// caller must keep a reference to it (for example in a field) until
        /// TalletraGlobal_DeinitDevs; a collected delegate makes the next callback crash.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern int TalletraGlobal_InitDevs(TALLETRA_DEVCHANGECALLBACK fun, IntPtr userData);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraGlobal_DeinitDevs();

        /// <summary>
        /// The two ints select a device. The returned handle is the dev argument of every
        /// TalletraDevice_* call, including TalletraDevice_CreateVideo.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern IntPtr TalletraGlobal_CreateDevice(int type, int idx);

        /// <summary>
        /// Pairs with TalletraGlobal_DeinitBarcode. DiscernBarcode, GetBarcodeCount and
        /// GetBarcodeData are called between the two.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern int TalletraGlobal_InitBarcode();

        [DllImport("taldeTra.dll")]
        public static extern int TalletraGlobal_DeinitBarcode();

        /// <summary>
        /// A string return type makes the marshaller copy the text and then free the native pointer
        /// with CoTaskMemFree, so the native side must allocate it that way; otherwise return
        /// IntPtr and free it through TalletraGlobal_DestroyString.
        /// </summary>
        [DllImport("taldeTra.dll", CharSet = CharSet.Unicode, CallingConvention = CallingConvention.Cdecl)]
        public static extern string TalletraDevice_GetSonixSerialNumberNEW();

        /// <summary>
        /// The found codes are read afterwards through the count and data calls, not from this
        /// return value.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern int TalletraGlobal_DiscernBarcode(IntPtr img);

        /// <summary>
        /// Barcode results are read after TalletraGlobal_DiscernBarcode: valid indexes for
        /// TalletraGlobal_GetBarcodeData run from 0 to this count minus one, and a count of 0 means
        /// nothing was found.
        /// </summary>
        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_GetBarcodeCount();

        /// <summary>
        /// Uses the same string-return marshalling as the serial-number call, so each call copies
        /// one result into a new managed string. With a count of 3, indexes 0, 1 and 2 are valid.
        /// </summary>
        [DllImport("taldeTra.dll", CharSet = CharSet.Unicode, CallingConvention = CallingConvention.Cdecl)]
        public static extern string TalletraGlobal_GetBarcodeData(int idx);

        /// <summary>
        /// CharSet.Unicode sends strPath as a UTF-16 pointer, so paths with non-ASCII characters
        /// reach native code intact. flag is passed through unchanged.
        /// </summary>
        [DllImport("taldeTra.dll", CharSet = CharSet.Unicode, CallingConvention = CallingConvention.Cdecl)]
        public static extern IntPtr TalletraGlobal_CreateImageFromFile(string strPath, int flag);

        /// <summary>
        /// Takes no cap handle, unlike the VideoCap calls that follow.
        /// </summary>
        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_VideoCapInit();

        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_VideoCapStop(IntPtr cap);

        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_DestroyVideoCap(IntPtr cap);

        /// <summary>
        /// Returns the cap handle that VideoCapPreCap, VideoCapAddVideoSrc, VideoCapStart,
        /// VideoCapStop and DestroyVideoCap take as their first argument.
        /// </summary>
        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern IntPtr TalletraGlobal_CreatVideoCap();

        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_VideoCapGetAudioDevNum();

        /// <summary>
        /// On Windows, CharSet.Auto marshals fileName as UTF-16, matching the Unicode declarations.
        /// bCapVideo is a 4-byte int, so pass 0 or 1 rather than a C# bool.
        /// </summary>
        [DllImport("taldeTra.dll", CharSet = CharSet.Auto, CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_VideoCapPreCap(
            IntPtr m_cap, string fileName, int nSelectMic, int FrameRate,
            int compressMode, int width, int Height, int bCapVideo);

        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_VideoCapStart(IntPtr cap);

        /// <summary>
        /// mVideo is a video handle of the kind TalletraDevice_CreateVideo returns, not a device
        /// handle.
        /// </summary>
        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_VideoCapAddVideoSrc(
            IntPtr cap, IntPtr mVideo);

        /// <summary>
        /// Same lifetime rule as TalletraGlobal_InitDevs: the callback delegate must stay
        /// referenced until TalletraGlobal_DeinitIdCard, and the one given to
        /// TalletraGlobal_DiscernIdCard until TalletraGlobal_StopIdCardDiscern.
        /// </summary>
        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_InitIdCard(TALLETRA_IDCARDCHANGECALLBACK fun, IntPtr userData);

        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_DeinitIdCard();

        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_ReadIdCard();

        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_DiscernIdCard(TALLETRA_IDCARDCHANGECALLBACK fun, IntPtr userData);

        /// <summary>
        /// Returns an image handle, which the TalletraImage_* calls such as TalletraImage_Save
        /// take.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern IntPtr TalletraGlobal_GetIdCardImage(int flag);

        /// <summary>
        /// Like the other plain string returns, the native buffer is freed by the marshaller after
        /// copying. The BStr-marked returns further down use SysFreeString instead.
        /// </summary>
        [DllImport("taldeTra.dll", CharSet = CharSet.Unicode, CallingConvention = CallingConvention.Cdecl)]
        public static extern string TalletraGlobal_GetIdCardData(int flag);

        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_StopIdCardDiscern();

        [DllImport("taldeTra.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraGlobal_InitFaceDetect();

        /// <summary>
        /// Takes two image handles in one call, and both must still be unreleased while it runs.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern int TalletraGlobal_DiscernFaceDetect(IntPtr img1, IntPtr img2);

        [DllImport("taldeTra.dll")]
        public static extern IntPtr TalletraGlobal_GetFaceRect(IntPtr img);

        /// <summary>
        /// Acts on a video handle, not an image. DisableFaceRectCrop takes the same video handle to
        /// turn the crop off.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern IntPtr TalletraGlobal_EnableFaceRectCrop(IntPtr video, int flag);

        [DllImport("taldeTra.dll")]
        public static extern IntPtr TalletraGlobal_DisableFaceRectCrop(IntPtr video);

        [DllImport("taldeTra.dll")]
        public static extern IntPtr TalletraGlobal_DeinitFaceDetect();

        [DllImport("taldeTra.dll")]
        public static extern int TalletraImage_Release(IntPtr img);

        /// <summary>
        /// fileName is sent as UTF-16, and flag is passed through unchanged.
        /// </summary>
        [DllImport("taldeTra.dll", CharSet = CharSet.Unicode)]
        public static extern int TalletraImage_Save(IntPtr img, string fileName, int flag);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraImage_GetWidth(IntPtr img);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraImage_GetHeight(IntPtr img);

        /// <summary>
        /// Argument order is the destination image and rect, then the source image and rect, then
        /// weight and flag.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern int TalletraImage_Blend(IntPtr imgDest, IntPtr rectDest, IntPtr imgSrc, IntPtr rectSrc, int weight, int flag);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraMemory_Release(IntPtr mem);

        [DllImport("taldeTra.dll")]        
        public static extern int TalletraImage_DelImageBackColor(IntPtr image);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraDevice_Release(IntPtr dev);

        /// <summary>
        /// Returned as IntPtr, so the marshaller neither copies nor frees the text. Read it with
        /// the Marshal.PtrToString call that matches the native encoding before it is freed.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern IntPtr TalletraDevice_GetFriendlyName(IntPtr dev);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraDevice_GetSubtype(IntPtr dev);

        /// <summary>
        /// Width and height are fetched separately for the same idx, so one resolution is the pair
        /// read with one index. For a count of 4, idx runs from 0 to 3.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern int TalletraDevice_GetResolutionCount(IntPtr dev);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraDevice_GetResolutionWidth(IntPtr dev, int idx);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraDevice_GetResolutionHeight(IntPtr dev, int idx);

        /// <summary>
        /// The Ex variants add a subtype to the lookup, so index 0 under one subtype can give a
        /// different width and height than index 0 under another.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern int TalletraDevice_GetResolutionCountEx(IntPtr dev, int subtype);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraDevice_GetResolutionWidthEx(IntPtr dev, int subtype, int idx);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraDevice_GetResolutionHeightEx(IntPtr dev, int subtype, int idx);

        /// <summary>
        /// hWnd is passed straight through as a native window handle.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern int TalletraDevice_ShowProperty(IntPtr dev, IntPtr hWnd);

        /// <summary>
        /// Four callbacks can be registered here; the arrival and touch delegates must outlive the
        /// returned video handle, so hold them until TalletraVideo_Release.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern IntPtr TalletraDevice_CreateVideo(IntPtr dev, int resolution, int subtype,
            TALLETRA_ARRIVALCALLBACK funArrival, IntPtr userArrival, TALLETRA_TOUCHCALLBACK funTouch, IntPtr userTouch, int resolutionStillCap, int subtypeStillCap);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraDevice_GetTalletraType(IntPtr dev);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraDevice_GetIndex(IntPtr dev);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraVideo_Release(IntPtr video);

        [DllImport("taldeTra.dll")]
        public static extern IntPtr TalletraVideo_GetDevice(IntPtr video);

        /// <summary>
        /// Takes the video together with a view handle and returns an image handle for the
        /// TalletraImage_* calls.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern IntPtr TalletraVideo_CreateImage(IntPtr video, int flag, IntPtr view);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraVideo_RotateLeft(IntPtr video);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraVideo_RotateRight(IntPtr video);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraVideo_Flip(IntPtr video);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraVideo_Mirror(IntPtr video);

        /// <summary>
        /// Each Enable call here has a matching Disable call that takes only the video handle. The
        /// Enable side carries the extra flag and, for deskew, nOffset.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern int TalletraVideo_EnableDelBkColor(IntPtr video, int flag);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraVideo_DisableDelBkColor(IntPtr video);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraVideo_EnableDeskew(IntPtr video, int flag, int nOffset);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraVideo_DisableDeskew(IntPtr video);

        /// <summary>
        /// The motion-detection delegate is called from native code while detection is on; keep it
        /// referenced until TalletraVideo_DisableMoveDetec or the video is released.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern int TalletraVideo_EnableMoveDetec(IntPtr video, int flag, TALLETRA_MOVEDETECCALLBACK fun, IntPtr userData);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraVideo_DisableMoveDetec(IntPtr video);

        /// <summary>
        /// Read from the video handle itself, not from the device's resolution list.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern int TalletraVideo_GetWidth(IntPtr video);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraVideo_GetHeight(IntPtr video);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraView_Release(IntPtr view);

        /// <summary>
        /// If native code keeps the attach delegate after this call returns, it must stay
        /// referenced as long as the view can call it.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern int TalletraView_SelectVideo(IntPtr view, IntPtr video, TALLETRA_ATTACHCALLBAK fun, IntPtr userData);

        /// <summary>
        /// text is sent as UTF-16, and clr is an unsigned 32-bit value. A value such as 0xFF000000
        /// therefore fits without an unchecked cast from int.
        /// </summary>
        [DllImport("taldeTra.dll", CharSet = CharSet.Unicode)]
        public static extern int TalletraView_SetText(IntPtr view, string text, uint clr);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraView_PlayCaptureEffect(IntPtr view);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraView_SetOriginal(IntPtr view);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraRect_Release(IntPtr rect);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraThumbnail_Release(IntPtr thumb);

        /// <summary>
        /// imagePath is sent to native code as UTF-16.
        /// </summary>
        [DllImport("taldeTra.dll", CharSet = CharSet.Unicode)]
        public static extern int TalletraThumbnail_Add(IntPtr thumb, string imagePath);

        [DllImport("taldeTra.dll", CharSet = CharSet.Unicode, CallingConvention = CallingConvention.Cdecl)]
        public static extern int TalletraThumbnail_GetCount(IntPtr thumb);

        /// <summary>
        /// With a BStr return, the marshaller copies the text and frees the native string with
        /// SysFreeString, so native code must allocate it as a BSTR.
        /// </summary>
        [DllImport("taldeTra.dll", CharSet = CharSet.Unicode, CallingConvention = CallingConvention.Cdecl)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public static extern string TalletraThumbnail_GetFileName(IntPtr thumb, int flag);

        /// <summary>
        /// The reader-change and reader delegates passed to this and TalletraGlobal_ReaderStart
        /// must stay referenced until TalletraGlobal_DeinitReader and TalletraGlobal_ReaderStop
        /// respectively.
        /// </summary>
        [DllImport("taldeTra.dll")]
        public static extern int TalletraGlobal_InitReader(TALLETRA_READERCHANGECALLBACK fun, IntPtr userData);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraGlobal_DeinitReader();

        [DllImport("taldeTra.dll")]
        public static extern int TalletraGlobal_ReaderStart(TALLETRA_READERCALLBACK fun, IntPtr userData);

        [DllImport("taldeTra.dll")]
        public static extern int TalletraGlobal_ReaderStop();

        /// <summary>
        /// Follows the same BStr rule as TalletraThumbnail_GetFileName: the result is copied into a
        /// managed string and the native BSTR is freed automatically.
        /// </summary>
        [DllImport("taldeTra.dll", CharSet = CharSet.Unicode, CallingConvention = CallingConvention.Cdecl)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public static extern string TalletraGlobal_ReaderGetCpuCreditCardNumber();
    }
}
