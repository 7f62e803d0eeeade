// Stand-in for the integration server's code service GetCode, which 030 PriteRenNumbers' UID dialog asks
// (GET <UidBaseUri>?BomNumber=..&AA=..&SupplierPlantNumber=..&Customer=..&Product=..&OrderNumber=.., JSON {Block1, Block2}).
// Start it with the plug-in's setting UidBaseUri, e.g. http://127.0.0.1:8765/GetCode: it answers on that port of 127.0.0.1.
// Block1 is the BomNumber and its AA ("<BomNumber>-<AA>"), Block2 a running number it keeps per BomNumber (in memory, from 1).
using System;
using System.Collections.Generic;
using System.Net;
using System.Text;
using Newtonsoft.Json;

namespace UidCodeService
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            if (args.Length != 1 || !Uri.TryCreate(args[0], UriKind.Absolute, out Uri uri) || uri.Scheme != "http")
            {
                Console.Error.WriteLine("usage: UidCodeService.exe http://127.0.0.1:<port>/GetCode   (the setting UidBaseUri)");
                return 1;
            }
            var numbers = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
            var listener = new HttpListener();
            listener.Prefixes.Add($"http://127.0.0.1:{uri.Port}/");
            listener.Start();
            Console.WriteLine($"GetCode on http://127.0.0.1:{uri.Port}{uri.AbsolutePath}");
            while (true)
            {
                HttpListenerContext ctx = listener.GetContext();
                var q = ctx.Request.QueryString;
                string bom = (q["BomNumber"] ?? "").Trim(), body;
                if (ctx.Request.Url.AbsolutePath != uri.AbsolutePath || bom.Length == 0)
                {
                    ctx.Response.StatusCode = bom.Length == 0 ? 400 : 404;
                    body = JsonConvert.SerializeObject(new { Message = bom.Length == 0 ? "BomNumber missing" : "not found" });
                }
                else
                {
                    numbers.TryGetValue(bom, out int n);
                    numbers[bom] = ++n;
                    body = JsonConvert.SerializeObject(new { Block1 = bom + "-" + (q["AA"] ?? "").Trim(), Block2 = n.ToString("D4") });
                }
                Console.WriteLine($"{ctx.Request.Url.Query} -> {body}");
                byte[] bytes = Encoding.UTF8.GetBytes(body);
                ctx.Response.ContentType = "application/json";
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
                ctx.Response.Close();
            }
        }
    }
}
