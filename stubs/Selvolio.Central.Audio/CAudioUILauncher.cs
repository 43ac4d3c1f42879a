// Stand-in for the voice recorder dialogs of the suite (microphone/dictation device, which cannot be had here).
// No recording device is present: nothing is recorded and the callers are told so (false).
namespace Selvolio.Central.Audio.UIs
{
    public static class CAudioUILauncher
    {
        /// <summary>Simple recorder into targetFile, at most maxSeconds; true when a recording was saved.</summary>
        public static bool simpleAudioRecorderDlg(string targetFile, string title, int maxSeconds) => false;

        /// <summary>SClip recorder into targetFile, at most maxSeconds; true when a recording was saved.</summary>
        public static bool SClipAudioRecord(string targetFile, int maxSeconds, string title) => false;
    }
}
