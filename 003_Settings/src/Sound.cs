using System.IO;
using System.Media;

namespace rsUtils
{
	/// <summary>
	/// Plays a WAV stream, such as a button's tap sound; a null stream plays nothing.
	/// </summary>
	public class Sound
	{
		private Stream stream;

		public Sound(Stream stream)
		{
			this.stream = stream;
		}

		public void Play()
		{
			if(stream == null) return;
			new SoundPlayer(stream).Play();
		}
	}
}
