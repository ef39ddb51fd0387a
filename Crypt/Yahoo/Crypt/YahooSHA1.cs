using System;

namespace Yahoo.Crypt
{
	/// <summary>
	/// Accumulates input into 16 big-endian words per 64-byte block and folds each full block into
	/// the five-word state H.
	/// </summary>
	class YahooSHA1
	{
		//these are needed throughout the class so they need to be declared here
		public uint sizeLo;
		uint sizeHi;
		uint[] H;//[5]
		uint[] W;//[80];		
		int lenW;

		public YahooSHA1()
		{
			//inits
			lenW =0;
			sizeLo = sizeHi =0;
			H = new uint[5];
			H[0] = 0x67452301;
			H[1] = 0xefcdab89;
			H[2] = 0x98badcfe;
			H[3] = 0x10325476;
			H[4]= 0xc3d2e1f0;
			W = new uint[80];
			for(int i=0;i<80;i++)
				W[i] =0;
		}
		
		/// <summary>
		/// Perform SHA-1 computations, we're really only concerned about the first 20 results.
		/// </summary>
		/// <param name="dataIn">Byte array to be computed.</param>
		public void Update(byte[] dataIn)
		{
			int nlen = dataIn.Length;

			// add the bytes to the W array	
			for (int i = 0; i < nlen; ++i)
			{
				// it works the way we would expect, on little and big endian
				W[lenW / 4] <<= 8;
				W[lenW / 4] |= dataIn[i];
				++lenW;

				// if the block size has been reached, transform and clear the buffer.
				if (lenW % 64 == 0)
				{
					// Runs only after exactly 64 bytes, so W[0..15] are full; a partial block
					// stays buffered.
					HashBlock();/* empties the block */
					lenW = 0;
				}

				sizeLo += 8;
				// sizeLo counts bits; if adding 8 wrapped it below 8, carry one into sizeHi.
				sizeHi += (sizeLo < 8) ? 1u : 0u;
			}
		}

		/// <summary>
		/// Pads the input (0x80, zeros, then the 64-bit bit count) and returns the 20-byte digest.
		/// </summary>
		public byte[] Final()
		{
			uint lo = sizeLo, hi = sizeHi;
			byte[] pad = new byte[((lenW < 56) ? 56 : 120) - lenW];
			pad[0] = 0x80;
			Update(pad);
			Update(new byte[] { (byte)(hi >> 24), (byte)(hi >> 16), (byte)(hi >> 8), (byte)hi,
				(byte)(lo >> 24), (byte)(lo >> 16), (byte)(lo >> 8), (byte)lo });
			byte[] digest = new byte[20];
			for (int i = 0; i < 20; i++)
				digest[i] = (byte)(H[i / 4] >> (24 - 8 * (i % 4)));
			return digest;
		}

		private void HashBlock()
		{
			
			// Expands W[16..79] from earlier words with a one-bit left rotate; i starts at 2 so
			// W[i - 2] stays in range.
			for (int i = 2; i + 14 < 80; ++i)
			{
				W[i + 14] = ((W[i + 11] ^ W[i + 6] ^ W[i - 2] ^ W[i]) >> 31)
									| (W[i + 11] ^ W[i + 6] ^ W[i - 2] ^ W[i]) << 1;
			}

			uint A = H[0], B = H[1], C = H[2], D = H[3], E = H[4];
			uint temp;
			int r = 0;
			for (; r <= 19; r++) 
			{
				temp = W[r] + ((A >> 27) | (A << 5)) + ((D ^ C) & B ^ D) + 1518500249 + E;
				E = D;
				D = C;
				C = (B << 30) | (B >> 2);
				B = A;
				A = temp;
			}
			for (; r <= 39; r++) 
			{
				temp = W[r] + ((A >> 27) | (A << 5)) + (D ^ C ^ B) + 1859775393 + E;
				E = D;
				D = C;
				C = (B << 30) | (B >> 2);
				B = A;
				A = temp;
			}
			for (; r <= 59; r++) 
			{
				// Subtracting 1894007588 gives the same 32-bit result as adding its unsigned
				// complement.
				temp = (((B | C) & D) | (B & C)) + W[r] + ((A >> 27) | (A << 5)) - 1894007588 + E;
				E = D;
				D = C;
				C = (B << 30) | (B >> 2);
				B = A;
				A = temp;
			}
			for (; r <= 79; r++) 
			{
				temp = W[r] + ((D ^ C ^ B) + ((A >> 27) | (A << 5)) + E) - 899497514;
				E = D;
				D = C;
				C = (B << 30) | (B >> 2);
				B = A;
				A = temp;
			}

			// Adds the block result into the running state so later blocks chain from it.
			H[0] += A;
			H[1] += B;
			H[2] += C;
			H[3] += D;
			H[4] += E;
		}

		
	}
}
