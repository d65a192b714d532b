/*
 * Tests a byte-to-RTF converter by running its entry point in-process with console output
 * captured, then checking the printed message and the written file. Each test writes its input as
 * notes.txt in a fresh temp directory and expects the fixed Header, the escaped body, then a
 * closing "}\n".
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using Xunit;

public class ConverterTests
{
 const string Header =
  "{\\rtf1\\ansi\\ansicpg1252\\deff0\\deflang1033{\\fonttbl{\\f0\\fswiss\\fcharset0 Arial;}}\n" +
  "{\\*\\generator Msftedit 5.41.15.1507;}\\viewkind4\\uc1\\pard\\f0\\fs20\n";

 /// <summary>
 /// xUnit builds a new instance for each test, so every test gets its own directory and the
 /// file-count check sees only its own files.
 /// </summary>
 readonly string Dir = Directory.CreateTempSubdirectory("ansi2utf8").FullName;

 // Runs the program's own Main, as the command line does, and returns what it printed.
 static string Run(params string[] args)
 {
  var console = Console.Out;
  var printed = new StringWriter();
  Console.SetOut(printed);
  // Main's string[] is passed as the single element of the argument array; the finally restores
  // the console even if Main throws.
  try { Assembly.Load("ANSI2UTF8_02").EntryPoint!.Invoke(null, new object[] { args }); }
  finally { Console.SetOut(console); }
  return printed.ToString();
 }

 string Input(byte[] bytes)
 {
  string name = Path.Combine(Dir, "notes.txt");
  File.WriteAllBytes(name, bytes);
  return name;
 }

 [Fact]
 public void OneArgumentWritesBesideTheInput()
 {
  string input = Input(Encoding.ASCII.GetBytes("hello\n"));
  // With one argument the output name is the input name plus ".rtf", and a lone "\n" becomes
  // "\\par\r\n".
  Assert.Equal(input + ".rtf successfully created\n", Run(input));
  Assert.Equal(Header + "hello\\par\r\n}\n", File.ReadAllText(input + ".rtf"));
 }

 [Fact]
 public void TwoArgumentsWriteTheNamedFile()
 {
  string output = Path.Combine(Dir, "out.rtf");
  Assert.Equal(output + " successfully created\n", Run(Input(Encoding.ASCII.GetBytes("hello")), output));
  Assert.Equal(Header + "hello}\n", File.ReadAllText(output));
 }

 [Fact]
 public void NoArgumentOrMoreThanTwoWritesNothing()
 {
  string input = Input(Encoding.ASCII.GetBytes("hello"));
  Assert.Equal("Input ANSI file required.\n", Run());
  Assert.Equal("Input ANSI file required.\n", Run(input, Path.Combine(Dir, "out.rtf"), "third"));
  // Only the input remains, proving no output file was created.
  Assert.Equal(new[] { input }, Directory.GetFiles(Dir));
 }

 [Fact]
 public void EscapesBracesBackslashesHighBytesAndLineEnds()
 {
  // Expected: 0x5c becomes two backslashes, braces gain a backslash, bytes from 0x80 become \'hh
  // in lowercase hex, CR LF gives one \par line, and 0x7f passes through unchanged.
  string input = Input(new byte[] { 0x61, 0x5c, 0x7b, 0x7d, 0xe9, 0x80, 0xff, 0x0d, 0x0a, 0x7f });
  Run(input, Path.Combine(Dir, "out.rtf"));
  Assert.Equal(Header + "a\\\\\\{\\}\\'e9\\'80\\'ff\\par\r\n\x7f}\n", File.ReadAllText(Path.Combine(Dir, "out.rtf")));
 }

 [Fact]
 public void InputLongerThanTheReadBufferIsCopiedWhole()
 {
  // 1000 times 5 bytes: one full 4096-byte read, then a short one; the output, 14 bytes for each
  // 5, overflows FileTools' write buffer and ends in a partly filled one that Flush must write.
  byte[] pattern = { 0x61, 0x5c, 0xe9, 0x62, 0x0a };
  byte[] expected = Encoding.ASCII.GetBytes("a\\\\\\'e9b\\par\r\n");
  string input = Input(Enumerable.Repeat(pattern, 1000).SelectMany(p => p).ToArray());
  Run(input, Path.Combine(Dir, "out.rtf"));
  byte[] body = Enumerable.Repeat(expected, 1000).SelectMany(p => p).ToArray();
  Assert.Equal(Encoding.ASCII.GetBytes(Header).Concat(body).Concat(new byte[] { 0x7d, 0x0a }),
   File.ReadAllBytes(Path.Combine(Dir, "out.rtf")));
 }
}
