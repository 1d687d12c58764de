using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Garviria.Data
{
	[Flags]
	public enum BlobAccess
	{
		Read = 1,
		ReadOnly = Read,
		Write = 2,
		ReadWrite = Read | Write,
	}

	/// <summary>
	/// The MD5 hash of a blob's content.
	/// </summary>
	[Serializable]
	public sealed class Md5Hash
	{
		private byte[] fHash;

		public Md5Hash(byte[] hash)
		{
			if (hash == null || hash.Length != 16)
				throw new ArgumentException("An MD5 hash has 16 bytes.", "hash");
			fHash = (byte[])hash.Clone();
		}

		public static Md5Hash Compute(Stream stream)
		{
			using (MD5 pMd5 = MD5.Create())
			{
				return new Md5Hash(pMd5.ComputeHash(stream));
			}
		}

		public override bool Equals(object pObject)
		{
			Md5Hash pOther = pObject as Md5Hash;
			if (pOther == null)
				return false;
			for (int i = 0; i < fHash.Length; i++)
				if (fHash[i] != pOther.fHash[i])
					return false;
			return true;
		}

		public override int GetHashCode()
		{
			return BitConverter.ToInt32(fHash, 0);
		}

		public override string ToString()
		{
			StringBuilder text = new StringBuilder(32);
			foreach (byte b in fHash)
				text.Append(b.ToString("x2"));
			return text.ToString();
		}
	}

	/// <summary>
	/// A field value of bytes kept outside the row, read and written through streams.
	/// </summary>
	public abstract class Blob
	{
		private Md5Hash fMd5Hash;

		public Stream Open(BlobAccess access, FileShare share)
		{
			if ((access & BlobAccess.Write) != 0)
				fMd5Hash = null;
			return InternalOpen(access, share);
		}

		protected abstract Stream InternalOpen(BlobAccess access, FileShare share);

		public abstract long Length { get; }

		/// <summary>
		/// A blob of its own with the same content.
		/// </summary>
		public abstract Blob Clone();

		/// <summary>
		/// The hash of the content, worked out on first use unless the blob's source gave it.
		/// </summary>
		public Md5Hash Md5Hash
		{
			get
			{
				if (fMd5Hash == null)
				{
					using (Stream pStream = Open(BlobAccess.Read, FileShare.Read))
						fMd5Hash = Md5Hash.Compute(pStream);
				}
				return fMd5Hash;
			}
		}

		protected void SetMd5Hash(Md5Hash hash)
		{
			fMd5Hash = hash;
		}
	}

	/// <summary>
	/// A blob kept in a temporary file, deleted once the blob is collected.
	/// </summary>
	public class TempBlob : Blob
	{
		private string fPath;

		/// <summary>
		/// An empty blob.
		/// </summary>
		public TempBlob()
		{
			fPath = Path.GetTempFileName();
		}

		/// <summary>
		/// A blob holding what is left to read of the stream; the stream is closed.
		/// </summary>
		public TempBlob(Stream content)
			: this()
		{
			using (content)
			using (FileStream pFile = new FileStream(fPath, FileMode.Create, FileAccess.Write, FileShare.None))
			{
				byte[] buffer = new byte[0x10000];
				int count;
				while ((count = content.Read(buffer, 0, buffer.Length)) > 0)
					pFile.Write(buffer, 0, count);
			}
		}

		~TempBlob()
		{
			try
			{
				File.Delete(fPath);
			}
			catch (IOException)
			{
				// still open somewhere; the temporary folder keeps it
			}
			catch (UnauthorizedAccessException)
			{
			}
		}

		/// <summary>
		/// Writing starts the content afresh.
		/// </summary>
		protected override Stream InternalOpen(BlobAccess access, FileShare share)
		{
			switch (access)
			{
				case BlobAccess.Read:
					return new FileStream(fPath, FileMode.Open, FileAccess.Read, share);
				case BlobAccess.Write:
					return new FileStream(fPath, FileMode.Create, FileAccess.Write, share);
				case BlobAccess.ReadWrite:
					return new FileStream(fPath, FileMode.Open, FileAccess.ReadWrite, share);
			}
			throw new ArgumentException("No such blob access.", "access");
		}

		public override long Length
		{
			get { return new FileInfo(fPath).Length; }
		}

		public override Blob Clone()
		{
			return new TempBlob(Open(BlobAccess.Read, FileShare.Read));
		}
	}
}
