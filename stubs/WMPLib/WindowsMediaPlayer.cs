// Stand-in for WMPLib.WindowsMediaPlayer: there is no Windows Media Player here, so the player keeps
// its URL and settings and plays no sound.
namespace WMPLib
{
    public class WindowsMediaPlayer
    {
        public string URL { get; set; } = "";

        public WindowsMediaPlayerSettings settings { get; } = new WindowsMediaPlayerSettings();

        public WindowsMediaPlayerControls controls { get; } = new WindowsMediaPlayerControls();

        public void close()
        {
            controls.stop();
            URL = "";
        }
    }

    public class WindowsMediaPlayerSettings
    {
        public bool autoStart { get; set; } = true;
    }

    public class WindowsMediaPlayerControls
    {
        // No sound device: playing and stopping change nothing.
        public void play() { }

        public void stop() { }
    }
}
