/*
 * Checks a four-segment hex license key against a licensee name, a version and a private key, and
 * on success leaves the key's expiry value in expDate. The constructor fills two static bit-swap
 * tables, m_Bits and x_Bits, which VS needs before it runs. VS replays those swaps over the
 * segments, compares 16-bit CRCs from Encript with segment values, and ends with a chain of three
 * CRCs. Segments travel as four-digit hex strings: SegmentValue parses them and HexWORD writes
 * them back.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;

namespace Settings
{
	public class Device
	{
		public long expDate;
		//Encryption Swaps,
		static long m_nSwaps = 0;
		//Decryption Swaps.
		static long x_nSwaps = 0;
		static char[] hexDigits = { 
			'0', '1', '2', '3', '4', '5', '6', '7',
			'8', '9', 'A', 'B', 'C', 'D', 'E', 'F'};

		public Device()
		{

			// Eight swaps, each between a bit of segment 0 and a bit of segment 1, so VS can also
			// apply them to its two-element private-key array.
			AddSwapBits(0, 0, 1, 15);

			AddSwapBits(0, 15, 1, 1);

			//WORD1: BIT6 <-> WORD2: BIT12
			AddSwapBits(0, 6, 1, 12);

			//WORD1: BIT8 <-> WORD2: BIT9
			AddSwapBits(0, 8, 1, 9);

			AddSwapBits(0, 13, 1, 1);

			//WORD1: BIT0 <-> WORD2: BIT10
			AddSwapBits(0, 0, 1, 10);

			//WORD1: BIT6 <-> WORD2: BIT8
			AddSwapBits(0, 6, 1, 8);

			AddSwapBits(0, 15, 1, 9);

			// Nineteen swaps spread over all four segments; VS undoes them in reverse order to
			// recover the key before its CRC check.
			this.AddxSwapBits(0, 0, 3, 2);

			this.AddxSwapBits(0, 1, 2, 3);

			this.AddxSwapBits(1, 7, 2, 6);

			this.AddxSwapBits(1, 0, 2, 1);

			this.AddxSwapBits(1, 2, 0, 9);

			this.AddxSwapBits(0, 1, 3, 4);

			this.AddxSwapBits(1, 6, 2, 5);

			this.AddxSwapBits(1, 3, 3, 14);

			// xWORD2: BIT5 <-> xWORD3: BIT11
			this.AddxSwapBits(1, 5, 2, 11);

			this.AddxSwapBits(0, 4, 2, 9);

			this.AddxSwapBits(1, 4, 3, 13);

			this.AddxSwapBits(1, 0, 2, 12);

			this.AddxSwapBits(1, 2, 2, 10);

			this.AddxSwapBits(0, 15, 3, 1);

			this.AddxSwapBits(0, 14, 2, 5);

			this.AddxSwapBits(1, 12, 2, 7);

			this.AddxSwapBits(1, 14, 2, 9);

			this.AddxSwapBits(1, 15, 0, 11);

			this.AddxSwapBits(0, 12, 3, 2);
		}

		public bool VS(string LicenseKey,
			string PrivateKey, string Licensee, string Version)
		{
			string[] KeySegs = new string[4];
			string hexstring;
			long a, b, c, d, yL;

			string[] pKeySegs = new string[2];

			// Segment 0 of the recovered key must equal this CRC of the upper-cased version
			// followed by the licensee.
			long prefixCRC = this.Encript(System.Text.Encoding.ASCII.GetBytes((Version + Licensee).ToUpper()));

			// Two hashes, one of the private key and one of a fixed phrase, are mixed by the
			// m_Bits swaps; their sum as a decimal string then replaces PrivateKey for the last
			// CRC step.
			pKeySegs[0] = HexWORD(this.Encript(System.Text.Encoding.ASCII.GetBytes(PrivateKey.ToUpper())));
			pKeySegs[1] = HexWORD(this.Encript(System.Text.Encoding.ASCII.GetBytes("LICENSE_PHRASE_PLACEHOLDER")));

			//We make the swaps the other way around
			for (yL = (m_nSwaps - 1); yL >= 0; yL += -1)
			{
				SwapBit(m_Bits[yL], pKeySegs);
			}//end for

			//Now we swapped the 2 hashes together.
			PrivateKey = Convert.ToString(SegmentValue(pKeySegs[0]) + SegmentValue(pKeySegs[1]));

			/* Now we split the key into the 4 different parts of the key */
			KeySegs = SplitKey(LicenseKey);

			//Can't recognise this license LicenseKey
			if (KeySegs.Length != 4)
			{
				return false;
			}

			//Backward swapping (because we LicenseKey has been swapped)
			for (yL = (x_nSwaps - 1); yL >= 0; yL += -1)
			{
				SwapBit(x_Bits[yL], KeySegs);
			}//end for

			// Segment 3 carries the CRC of the licensee joined with the first three recovered
			// segments, all upper-cased.
			hexstring = (Licensee + KeySegs[0] + KeySegs[1] +
				KeySegs[2]).ToUpper();

			b = Encript(System.Text.Encoding.ASCII.GetBytes(hexstring));

			// compare new key-part 4 with available key-part 4
			if (b != SegmentValue(KeySegs[3]))
			{
				return false;
			}

			// The m_Bits swaps are replayed in reverse twice over segments 0 and 1 before segment
			// 0 is compared with prefixCRC.
			for (yL = (m_nSwaps - 1); yL >= 0; yL += -1)
			{
				SwapBit(m_Bits[yL], KeySegs);
			}//end for

			for (yL = (m_nSwaps - 1); yL >= 0; yL += -1)
			{
				SwapBit(m_Bits[yL], KeySegs);

			}//end for

			if (prefixCRC == SegmentValue(KeySegs[0].ToUpper()))
			{
				if (SegmentValue(KeySegs[3]) == b)
				{  // license-key CRC's match
					// Segment 1 holds the expiry value; b is then reset to the licensee CRC to
					// seed the chain below.
					expDate = SegmentValue(KeySegs[1]);  //get out the expire date
					b = Encript(System.Text.Encoding.ASCII.GetBytes(Licensee.ToUpper()));
				}
				else
				{
					return false;
				}
			}
			else
			{
				return false;
			}

			//Shuffles the swaps
			for (yL = 0; yL <= (m_nSwaps - 1); yL += 1)
			{
				SwapBit(m_Bits[yL], KeySegs);
			}

			//Start Crypting
			a = Encript(System.Text.Encoding.ASCII.GetBytes(KeySegs[0].ToUpper()), b);
			c = Encript(System.Text.Encoding.ASCII.GetBytes(KeySegs[1].ToUpper()), a);
			d = Encript(System.Text.Encoding.ASCII.GetBytes(PrivateKey.ToUpper()), c);

			if (d == SegmentValue(KeySegs[2].ToUpper()))
			{
				return true;
			}
			else
			{
				return false;
			}
		}

		//EasyHex/Dec convert between Word and HexWord format
		public static string HexWORD(long WORD)
		{
			// Returns the low 16 bits of WORD as four lowercase hex digits, high byte first; on a
			// little-endian machine 6699 (0x1A2B) gives "1a2b" and 0x12345 gives "2345".
			int i;
			string HW = "";
			Int64 x = 0;
			byte[] bw, bw2 = new byte[2]{0,0};
			bw = new byte[2];
			GCHandle h = GCHandle.Alloc(x, GCHandleType.Pinned);
			IntPtr ptr = h.AddrOfPinnedObject();

			bw2 = BitConverter.GetBytes(WORD);
			Marshal.Copy(bw2, 0, ptr, 2);
			Marshal.Copy(ptr, bw, 0, 2);

			for (i = 1; i >= 0; i--)
			{
				if (bw[i].ToString("X").Length == 1)
				{
					HW = HW + "0" + bw[i].ToString("X").ToLower();
				}
				else
				{
					HW = HW + bw[i].ToString("X").ToLower();
				}
			}

			return HW;
		}

		public static void AddSwapBits(byte Word1, byte Bit1, byte Word2, byte Bit2)
		{
			m_nSwaps++;

			if (Word1 < 0 || Word1 > 3 || Word2 < 0 || Word2 > 3)
			{
				return;
			}

			if (Bit1 < 0 || Bit1 > 15 || Bit2 < 0 || Bit2 > 15)
			{
				return;
			}

			m_Bits[m_nSwaps - 1].iWord1 = Word1;
			m_Bits[m_nSwaps - 1].iBit1 = Bit1;
			m_Bits[m_nSwaps - 1].iWord2 = Word2;
			m_Bits[m_nSwaps - 1].iBit2 = Bit2;
		}

		public void AddxSwapBits(byte Word1, byte Bit1, byte Word2, byte Bit2)
		{
			x_nSwaps++;

			if (Word1 < 0 || Word1 > 3 || Word2 < 0 || Word2 > 3)
			{
				return;
			}

			if (Bit1 < 0 || Bit1 > 15 || Bit2 < 0 || Bit2 > 15)
			{
				return;
			}

			x_Bits[x_nSwaps - 1].iWord1 = Word1;
			x_Bits[x_nSwaps - 1].iBit1 = Bit1;
			x_Bits[x_nSwaps - 1].iWord2 = Word2;
			x_Bits[x_nSwaps - 1].iBit2 = Bit2;
		}

		/// <summary>
		/// CRC-16 with polynomial 0x1021 from a zero start, reading each byte's bits least
		/// significant first: feedback is bit 15 XOR the input bit, the register shifts left within
		/// 16 bits, so results stay in 0 to 65535; the byte 0x01 gives 0x9188.
		/// </summary>
		public long Encript(byte[] Buffer)
		{
			bool flag;
			long algCRC = 0;

			for (int x = 0; x <= Buffer.Length - 1; x++)
			{
				for (byte i = 0; i < 8; i++)
				{
					flag = ((algCRC & 32768) == 32768 ^ (Buffer[x] & (byte)(Math.Pow(2, i))) == (byte)(Math.Pow(2, i)));

					algCRC = (algCRC & 32767) * 2;

					if (flag)
					{
						algCRC = algCRC ^ 0x1021;
					}
				}
			}
			return algCRC;
		}


		/* This algorithm will operate on databytes 8 bit per cycle and reduce CRC to  16 bit */
		public long Encript(byte[] Buffer, long prefixCRC)
		{
			// Parameters:     prefixCRC = CRC of already hashed data sequence.
			//      Can be used to accumulate several calls. Use 0 to initialize.
			//                 Buffer = data block to be evaluated
			// Returns:        Calculated CRC-16 in the Int32 range
			bool flag;
			// Same CRC as the one-argument overload but started from prefixCRC, so calls can be
			// chained; a seed of 0 gives the same result.
			long algCRC = prefixCRC;

			for (int x = 0; x <= Buffer.Length - 1; x++)
			{
				for (byte i = 0; i < 8; i++)
				{
					flag = ((
						(algCRC & 32768) == 32768) ^ ((Buffer[x] &
						(byte)(Math.Pow(2, i))) ==
						(byte)(Math.Pow(2, i))));

					algCRC = (algCRC & 32767) * 2;
					if (flag)
					{
						algCRC = algCRC ^ 0x1021;
					}
				}//next bit
			}//next char

			return algCRC;
		}


		/// <summary>
		/// Hex pairs are read from the right into bw and the bytes read back as a native-order
		/// Int32, so on a little-endian machine "1a2b" gives 6699 and "ffffffff" gives -1. Null,
		/// empty, odd-length or over-eight-digit strings give 0; non-hex digits make Byte.Parse
		/// throw.
		/// </summary>
		private static long SegmentValue(string HexString)
		{
			int i;
			byte[] bw = new byte[4];

			if (!string.IsNullOrEmpty(HexString))
			{
				if (HexString.Length / 2 != HexString.Length / 2.0)
				{
					return 0;
				}

				if (HexString.Length > 8)
				{
					return 0;
				}

				int n = 0;

				for (i = HexString.Length - 1; i >= 0; i += -2)
				{
					bw[n] = Byte.Parse((HexString.Substring(i - 1, 2)), System.Globalization.NumberStyles.HexNumber);
					n += 1;
				}

				long x = 0;
				GCHandle h = GCHandle.Alloc(x, GCHandleType.Pinned);
				IntPtr ptr = h.AddrOfPinnedObject();

				Marshal.Copy(bw, 0, ptr, 4);
				x = Marshal.ReadInt32(ptr);
				return x; 
			}
			else
			{
				return 0;
			}
		}

		/// <summary>
		/// Exchanges bit iBit1 of segment iWord1 with bit iBit2 of segment iWord2, reading both
		/// values before writing, so a swap list run backward undoes the same list run forward.
		/// Every entry the constructor adds names two different segments.
		/// </summary>
		private static void SwapBit(TBits BitList, string[] KeySegs)
		{
			long v1 = SegmentValue(KeySegs[BitList.iWord1]);
			long v2 = SegmentValue(KeySegs[BitList.iWord2]);
			long m1 = (long)Math.Pow(2, BitList.iBit1);
			long m2 = (long)Math.Pow(2, BitList.iBit2);

			if ((v2 & m2) > 0)
			{
				KeySegs[BitList.iWord1] = HexWORD(v1 | m1);
			}
			else
			{
				KeySegs[BitList.iWord1] = HexWORD(v1 & ~(m1));
			}

			if ((v1 & m1) > 0)
			{
				KeySegs[BitList.iWord2] = HexWORD(v2 | m2);
			}
			else
			{
				KeySegs[BitList.iWord2] = HexWORD(v2 & ~(m2));
			}
		}

		/// <summary>
		/// Splitting on '-' gives one entry per dash plus one, so only keys with exactly three
		/// dashes pass VS's length check; a key without a dash returns four null entries.
		/// </summary>
		private static string[] SplitKey(string LicenseKey)
		{
			/* Split License Key with its '-' char and return
			the divided string array.*/
			string[] keys = new string[4];

			if (LicenseKey.IndexOf("-") == -1)
			{
				return keys;
			}

			//The license-key seems ok:
			char[] c = new char[] { '-' };
			keys = LicenseKey.Split(c);

			//Now we have the 4 parts of the license key in the string array
			return keys;
		}


		public static string ToHexString(byte[] bytes)
		{
			char[] chars = new char[bytes.Length * 2];
			for (int i = 0; i < bytes.Length; i++)
			{
				int b = bytes[i];
				chars[i * 2] = hexDigits[b >> 4];
				chars[i * 2 + 1] = hexDigits[b & 0xF];
			}

			return new string(chars);
		}

		public static string ToHexString(byte bytes)
		{
			char[] chars = new char[2];
			int b = bytes;
			chars[0] = hexDigits[b >> 4];
			chars[1] = hexDigits[b & 0xF];

			return new string(chars);
		}

		/// <summary>
		/// Unit is matched case-insensitively: m minutes, s seconds, t ticks, mm milliseconds, yyyy
		/// days/365, q days/365/4, else days. Convert.ToInt64 rounds, so 548 days as yyyy gives 2;
		/// a null unit yields -1.
		/// </summary>
		public static long DateDiff(string howtocompare, DateTime startDate, DateTime endDate)
		{
			long diff = 0;

			try
			{
				TimeSpan TS = new TimeSpan(endDate.Ticks - startDate.Ticks);
				switch (howtocompare.ToLower())
				{
					case "m":
						diff = Convert.ToInt64(TS.TotalMinutes);
						break;
					case "s":
						diff = Convert.ToInt64(TS.TotalSeconds);
						break;
					case "t":
						diff = Convert.ToInt64(TS.Ticks);
						break;
					case "mm":
						diff = Convert.ToInt64(TS.TotalMilliseconds);
						break;
					case "yyyy":
						diff = Convert.ToInt64((TS.TotalDays / 365));
						break;
					case "q":
						diff = Convert.ToInt64((TS.TotalDays / 365) / 4);
						break;
					default:
						diff = Convert.ToInt64(TS.TotalDays);
						break;
				}
			}
			catch (Exception)
			{
				diff = -1;
			}
			return diff;
		}

		//Structs
		
		struct TBits
		{
			public byte iWord1, iBit1, iWord2, iBit2;
		}


		//Arrays
		static TBits[] m_Bits = new TBits[50];
		/// <summary>
		/// Both swap tables are static, shared by every Device instance, with 50 slots each.
		/// </summary>
		static TBits[] x_Bits = new TBits[50];
	}
		
}
