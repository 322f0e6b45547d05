using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SolreTra.Garvevex.FileManagement;
using Xunit;

/// <summary>FileTransfer, the device side of the piece-wise file transfer, in a domain whose app.config
/// points its temp and options folders at a fresh folder (it reads them once, at construction).</summary>
public sealed class FileTransferTests : IDisposable
{
	readonly string folder = Path.Combine(Path.GetTempPath(), "filetransfer-tests-" + Guid.NewGuid().ToString("N"));
	readonly AppDomain domain;
	readonly Device device;

	public FileTransferTests()
	{
		Directory.CreateDirectory(folder);
		var config = Path.Combine(folder, "app.config");
		new XElement("configuration", new XElement("appSettings",
			new XElement("add", new XAttribute("key", "FileTransfer.TempPath"), new XAttribute("value", Path.Combine(folder, "temp"))),
			new XElement("add", new XAttribute("key", "FileTransfer.AliasFilePath"), new XAttribute("value", folder)))).Save(config);
		domain = AppDomain.CreateDomain("filetransfer", null, new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = config });
		device = (Device)domain.CreateInstanceAndUnwrap(typeof(Device).Assembly.FullName, typeof(Device).FullName);
	}

	public void Dispose()
	{
		AppDomain.Unload(domain);
		Directory.Delete(folder, true);
	}

	static byte[] Content(int length, int seed)
	{
		var content = new byte[length];
		new Random(seed).NextBytes(content);
		return content;
	}

	/// <summary>49152 bytes are 65536 characters of base64, two pieces of 32768 exactly. 24579 bytes are one
	/// piece and 4 characters: under Mono on Linux the 4 header lines of the temp file end in \n, 4 bytes
	/// fewer than 2 a line would count.</summary>
	[Theory]
	[InlineData(49152)]
	[InlineData(24579)]
	public void FileIsReadInThePiecesItsTextFills(int length)
	{
		var content = Content(length, 1);
		var path = Path.Combine(folder, "whole.bin");
		File.WriteAllBytes(path, content);

		Assert.Equal(content, device.Download(path, "session"));
	}

	[Fact]
	public void UploadsOfTwoSessionsTakenInTurnByOneInstanceBothArrive()
	{
		byte[] first = Content(40000, 2), second = Content(40000, 3);
		string firstPath = Path.Combine(folder, "first.bin"), secondPath = Path.Combine(folder, "second.bin");

		device.Upload(new[] { firstPath, secondPath }, new[] { "one", "two" }, new[] { first, second });

		Assert.Equal(first, File.ReadAllBytes(firstPath));
		Assert.Equal(second, File.ReadAllBytes(secondPath));
	}

	[Fact]
	public void PieceSentAgainAfterItsAppendFailedIsWritten()
	{
		var content = Content(40000, 4);
		var path = Path.Combine(folder, "retried.bin");

		device.UploadRetryingFirstPiece(path, "session", content);

		Assert.Equal(content, File.ReadAllBytes(path));
	}

	/// <summary>Runs in the test's domain, as the device service calls FileTransfer.</summary>
	public class Device : MarshalByRefObject
	{
		readonly FileTransfer files = new FileTransfer();

		static string[] Pieces(byte[] content, int size)
		{
			var text = Convert.ToBase64String(content);
			return Enumerable.Range(0, (text.Length + size - 1) / size).Select(i => text.Substring(i * size, Math.Min(size, text.Length - i * size))).ToArray();
		}

		public byte[] Download(string path, string session)
		{
			var info = files.ReadFileInfo(path, true, session);
			var text = string.Concat(Enumerable.Range(0, (int)info.iPieces).Select(piece => files.ReadFile(path, piece, session)));
			files.DoneWithFile(path, false, false, session);
			return Convert.FromBase64String(text);
		}

		/// <summary>Writes each file's pieces in turn, one piece of each file at a time.</summary>
		public void Upload(string[] paths, string[] sessions, byte[][] contents)
		{
			var pieces = contents.Select(c => Pieces(c, files.iPieceSizeInChars)).ToArray();
			for (int piece = 0; piece < pieces.Max(p => p.Length); piece++)
				for (int i = 0; i < paths.Length; i++)
					if (piece < pieces[i].Length)
						files.WriteFile(paths[i], piece, sessions[i], pieces[i][piece]);
			for (int i = 0; i < paths.Length; i++)
				files.FinalizeFile(paths[i], sessions[i]);
		}

		/// <summary>Sends piece 0 garbled first (its append fails), then every piece as it is.</summary>
		public void UploadRetryingFirstPiece(string path, string session, byte[] content)
		{
			var pieces = Pieces(content, files.iPieceSizeInChars);
			try
			{
				files.WriteFile(path, 0, session, "@@@@" + pieces[0]);
			}
			catch (FormatException)
			{
			}
			for (int piece = 0; piece < pieces.Length; piece++)
				files.WriteFile(path, piece, session, pieces[piece]);
			files.FinalizeFile(path, session);
		}
	}
}
