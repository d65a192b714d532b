/*
 * Wraps a FileStream for either sequential reading or writing. Reads fill the caller's buffer
 * completely and advance Position. Single-byte writes collect in WriteBuffer and reach the stream
 * through WriteNext when it fills or on Flush. Length is the file size when reading and the count
 * of bytes written when writing.
 */
using System;
using System.IO;

class FileTools
{
 private FileStream FS;
 private long FileLength = 0, Position = 0;
 private bool ForWrite = true;

 // Write specific
 private byte[] WriteBuffer;
 private int WriteBufferPosition;

 public FileTools(string FileName, bool ForWrite)
 {
  if (!ForWrite)
  {
   FS = new FileStream(FileName, FileMode.Open, FileAccess.Read);
   FileLength = FS.Length;
   this.ForWrite = false;
  }
  else
  {
   FS = new FileStream(FileName, FileMode.Create, FileAccess.Write);
   WriteBuffer = new byte[0x1002];
   WriteBufferPosition = 0;
  }
 }

 public long Length
 {
  get
  {
   if (ForWrite) return Position; else return FileLength;
  }
 }

 public long BytesRead
 {
  get
  {
   return Position;
  }
 }

 public void Write(byte Value)
 {
  if (WriteBufferPosition == WriteBuffer.Length) { WriteNext(WriteBuffer); WriteBufferPosition = 0; };
  WriteBuffer[WriteBufferPosition++] = Value;
 }

 public int GetNext(ref byte[] buffer)
 {
  // On the last chunk the caller's buffer is shrunk to the bytes left, e.g. to 1808 for a
  // 10000-byte file after two 4096 reads, so the loop reads exactly that many.
  if (FileLength - Position < buffer.Length) Array.Resize(ref buffer, (int)(FileLength - Position));
  Int32 BytesRead = 0;
  while (BytesRead < buffer.Length)
  {
   BytesRead += FS.Read(buffer, BytesRead, buffer.Length - BytesRead);
  }
  Position += BytesRead;
  return BytesRead;
 }

 public long WriteNext(byte[] buffer)
 {
  FS.Write(buffer, 0, buffer.Length);
  Position += buffer.Length;
  return Position;
 }

 public void Flush()
 {
  if (ForWrite)
  {
   if (WriteBufferPosition != 0)
   {
    Array.Resize(ref WriteBuffer, WriteBufferPosition);
    WriteNext(WriteBuffer);
    WriteBufferPosition = 0;
   }
  }
  FS.Flush();
 }

 public void Close()
 {
  Flush();
  FS.Close();
 }

}
