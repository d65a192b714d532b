using System;

namespace ANSI2UTF8_02
{
 class Program
 {
  static void Main(string[] args)
  {
   // With one argument the output name is derived from the input, e.g. notes.txt gives
   // notes.txt.rtf.
   if (args.Length < 1)
   {
    Console.WriteLine("Input ANSI file required.");
    return;
   }

   switch (args.Length)
   {
    case 1:
     new ANSI2UTF8(args[0], args[0] + ".rtf");
     Console.WriteLine("{0} successfully created", args[0] + ".rtf");
     break;

    case 2:
     new ANSI2UTF8(args[0], args[1]);
     Console.WriteLine("{0} successfully created", args[1]);
     break;

    default:
     Console.WriteLine("Input ANSI file required.");
     break;
   }
  }
 }
}
