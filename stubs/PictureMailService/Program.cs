// Stand-in for the picture-mail web service that the library's http:// URLs name (see Store.cs for
// its data, Server.cs for what it serves). Start it as
//   mono PictureMailService.exe PORT DATA_FOLDER
// and name it as the proxy of the program: http_proxy=http://127.0.0.1:PORT
using System;
using System.Threading;

namespace PictureMailService
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            if (args.Length != 2)
            {
                Console.Error.WriteLine("usage: PictureMailService.exe PORT DATA_FOLDER");
                Environment.Exit(2);
            }
            new Server(Store.Load(args[1])).Start(int.Parse(args[0]));
            Console.WriteLine("Picture-mail service stand-in listening on port " + args[0]);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
