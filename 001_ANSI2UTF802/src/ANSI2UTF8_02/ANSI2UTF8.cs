/*
 * Converts a byte file into an RTF document: the constructor writes a fixed RTF header, passes
 * every input byte through ISO88591 into buffered output, then writes a closing brace and closes
 * both files. The header and footer go straight to the stream via WriteNext, while body bytes wait
 * in the FileTools write buffer.
 */
using System;
using System.Text;

namespace ANSI2UTF8_02
{
 class ANSI2UTF8
 {
  private FileTools Input;
  private FileTools Output;

  private byte backslash = 0x5c;
  private byte singlequote = 0x27;
  private byte LeftBrace = 0x7b;
  private byte RightBrace = 0x7d;
  private byte CarriageReturn = 0x0d;
  private byte LineFeed = 0x0a;

  private byte[] Par = new byte[] { 0x5c, 0x70, 0x61, 0x72 };
  private byte[] Hex =
   new byte[] { 0x30, 0x31, 0x32, 0x33, 0x34, 0x35, 0x36, 0x37, 0x38, 0x39, 0x61, 0x62, 0x63, 0x64, 0x65, 0x66 };

  public ANSI2UTF8(string FileIn, string FileOut)
  {
   Input = new FileTools(FileIn, false);
   Output = new FileTools(FileOut, true);
   WriteHeader();
   CopyText();
   WriteFooter();
   Output.Close();
   Input.Close();
  }

  private void WriteHeader()
  {
   Output.WriteNext(Encoding.UTF8.GetBytes(@"{\rtf1\ansi\ansicpg1252\deff0\deflang1033{\fonttbl{\f0\fswiss\fcharset0 Arial;}}" + Environment.NewLine));
   Output.WriteNext(Encoding.UTF8.GetBytes(@"{\*\generator Msftedit 5.41.15.1507;}\viewkind4\uc1\pard\f0\fs20" + Environment.NewLine));
  }


  /// <summary>
  /// Reads chunks until the read count reaches the file length. The final Flush must run before
  /// WriteFooter, or the closing brace would land ahead of the buffered body.
  /// </summary>
  private void CopyText()
  {
   int BytesRead; byte[] Buffer = new byte[4096];
   while (Input.BytesRead < Input.Length)
   {
    BytesRead = Input.GetNext(ref Buffer);
    for (int i = 0; i < BytesRead; i++)
    {
     ISO88591(Buffer[i]);
    }
   }
   Output.Flush();
  }

  private void WriteFooter()
  {
   Output.WriteNext(Encoding.UTF8.GetBytes("}" + Environment.NewLine));
  }

  /// <summary>
  /// A byte above 127 becomes a backslash, a quote and two Hex entries picked by its high and low
  /// four bits, e.g. 0xE9 gives Hex[14] then Hex[9]. CR is dropped and LF becomes Par plus CR LF,
  /// so CRLF and a bare LF each yield one paragraph mark.
  /// </summary>
  public void ISO88591(byte Bite)
  {
   if (Bite > 127)
   {
    Output.Write(backslash);
    Output.Write(singlequote);
    Output.Write(Hex[Bite >> 4]);
    Output.Write(Hex[Bite & 0xf]);
   }
   else
   if (Bite == backslash | Bite == LeftBrace | Bite == RightBrace)
   {
    Output.Write(backslash);
    Output.Write(Bite);
   }
   else
    if (Bite == LineFeed)
    {
     foreach (byte b in Par)
      Output.Write(b);
     Output.Write(CarriageReturn);
     Output.Write(LineFeed);
    }
    else
     if (Bite == CarriageReturn) return;
     else
     {
      Output.Write(Bite);
     }
  }

  public void UTF8(byte Bite)
  {
   if (Bite == backslash | Bite == LeftBrace | Bite == RightBrace)
   {
    Output.Write(backslash);
    Output.Write(Bite);
   }
   else
    if (Bite == LineFeed)
     {
     foreach (byte b in Par)
      Output.Write(b);
     Output.Write(CarriageReturn);
      Output.Write(LineFeed);
     }
     else
      if (Bite == CarriageReturn) return;
      else
      {
       Output.Write(Bite);
      }
  }
 }
}
