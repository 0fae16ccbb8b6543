/*
 * Runs the updater end to end. A temporary tree holds a served folder with an update list and
 * files, a program folder with UpdateEr.exe, its libraries and its config, and an empty working
 * folder. python3's http.server serves the first folder on a free port, and the config is pointed
 * at that port. A small QUATEVIO.exe compiled at run time records its own folder. The updater then
 * runs under mono from the working folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Xunit;

namespace UpdateEr.Tests
{
	// The update job as its user runs it: UpdateEr.exe from its own folder, against a plain web server
	// (python3's http.server) that serves an update list and the files it names.
	public class UpdateJobTests
	{
		static int FreePort()
		{
			// Port 0 lets the system pick a free port, and the listener is stopped so the web
			// server can bind it.
			var l = new TcpListener(IPAddress.Loopback, 0);
			l.Start();
			int port = ((IPEndPoint)l.LocalEndpoint).Port;
			l.Stop();
			return port;
		}

		static Process Start(string file, string args, string dir)
		{
			// With UseShellExecute off, WorkingDirectory becomes the child's current folder, which
			// is what the test varies.
			var psi = new ProcessStartInfo(file, args) { WorkingDirectory = dir, UseShellExecute = false };
			return Process.Start(psi);
		}

		[Fact]
		public void Update_downloads_the_listed_files_but_UPDATE_EXE_into_its_folder_and_starts_QUATEVIO()
		{
			string root = Path.Combine(Path.GetTempPath(), "updjob" + Guid.NewGuid().ToString("N"));
			string server = Path.Combine(root, "server"), program = Path.Combine(root, "program"), work = Path.Combine(root, "work");
			Directory.CreateDirectory(Path.Combine(server, "AMS", "ClientFiles"));
			Directory.CreateDirectory(program);
			Directory.CreateDirectory(work);
			// The list gives a version in brackets, then the file names separated by commas.
			File.WriteAllText(Path.Combine(server, "AMS", "AdminUpdate.htm"), "[2.0.0]\nA.txt,B.txt,UPDATE.EXE\n");
			File.WriteAllText(Path.Combine(server, "AMS", "ClientFiles", "A.txt"), "first file");
			File.WriteAllText(Path.Combine(server, "AMS", "ClientFiles", "B.txt"), "second file");
			// UPDATE.EXE exists on the server, so its absence from the program folder later shows
			// the updater skips it rather than failing to find it.
			File.WriteAllText(Path.Combine(server, "AMS", "ClientFiles", "UPDATE.EXE"), "never fetched");

			string bin = AppDomain.CurrentDomain.BaseDirectory;
			foreach (string f in Directory.GetFiles(bin, "*.dll"))
				File.Copy(f, Path.Combine(program, Path.GetFileName(f)));
			File.Copy(Path.Combine(bin, "UpdateEr.exe"), Path.Combine(program, "UpdateEr.exe"));
			int port = FreePort();
			File.WriteAllText(Path.Combine(program, "UpdateEr.exe.config"), File.ReadAllText(Path.Combine(bin, "UpdateEr.exe.config"))
				.Replace("127.0.0.1:8088", "127.0.0.1:" + port));
			// QUATEVIO.exe stands for the real program: it only notes the folder it runs from.
			string started = Path.Combine(root, "started");
			var compiled = new Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(
				new System.CodeDom.Compiler.CompilerParameters { GenerateExecutable = true, OutputAssembly = Path.Combine(program, "QUATEVIO.exe") },
				"class Q { static void Main() { System.IO.File.WriteAllText(@\"" + started + "\", System.AppDomain.CurrentDomain.BaseDirectory); } }");
			Assert.False(compiled.Errors.HasErrors);

			var web = Start("python3", "-m http.server " + port + " --bind 127.0.0.1", server);
			try
			{
				// Up to 50 tries 100 ms apart, about 5 s, until the server accepts a connection.
				for (int i = 0; i < 50; i++)
				{
					try { new TcpClient("127.0.0.1", port).Close(); break; } catch (SocketException) { Thread.Sleep(100); }
				}
				var updater = Start("mono", "\"" + Path.Combine(program, "UpdateEr.exe") + "\"", work);
				Assert.True(updater.WaitForExit(60000), "the updater did not exit");
				// Into its own folder, beside the QUATEVIO.exe it starts, whatever the working folder.
				Assert.Equal("first file", File.ReadAllText(Path.Combine(program, "A.txt")));
				Assert.Equal("second file", File.ReadAllText(Path.Combine(program, "B.txt")));
				Assert.False(File.Exists(Path.Combine(program, "UPDATE.EXE")));
				Assert.Empty(Directory.GetFiles(work));
				// QUATEVIO.exe may still be starting after the updater exits. The wait ends once
				// the marker has content, not merely once it exists.
				for (int i = 0; i < 50 && !(File.Exists(started) && new FileInfo(started).Length > 0); i++)
					Thread.Sleep(100);
				Assert.True(File.Exists(started), "QUATEVIO.exe was not started");
				// From its own folder, so that it finds its libraries beside it.
				Assert.Equal(program, File.ReadAllText(started).TrimEnd('/'));
			}
			finally
			{
				web.Kill();
				Directory.Delete(root, true);
			}
		}
	}
}
