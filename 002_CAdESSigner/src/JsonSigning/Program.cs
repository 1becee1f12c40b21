using System;
using CAdESSigner;
using System.IO;
using System.Configuration;
using WebApplication1.Cms;

namespace JsonSigning
{
    class Program
    {
        static void Main(string[] args)
        {
            try
            {
                string filePath = null;
                string pin = null;
                string credentials = null;
                string savedPath = null;
                // Ktra tham số truyền vào phải tồn tại
                if (args == null || args.Length == 0)
                {
                    Console.WriteLine("Parameters invalid");
                    Console.WriteLine("Please use command line: digisign.exe filePath pin");
                    return;
                }

                // Ktra thứ tự các tham số truyền vào
                filePath = args[0];

                // Ktra tồn tại file đầu vào
                if (string.IsNullOrEmpty(filePath) || !File.Exists(filePath))
                {
                    Console.WriteLine("99: File not found");
                    return;
                }

                // Lấy mã PIN truyền vào
                pin = args.Length > 1 ? args[1] : null;

                // Ktra người dùng có truyền vào mã pin hay ko
                if (string.IsNullOrEmpty(pin))
                {
                    Console.WriteLine("98: Please input smartcard user pin");
                    return;
                }
                // Ktra tồn tại credentials
                credentials = args.Length > 2 ? args[2] : null;
                if (string.IsNullOrEmpty(credentials))
                {
                    Console.WriteLine("97: invalid credentials");
                    return;
                }

                // Ktra PK
                if (!credentials.StartsWith("PK:", StringComparison.Ordinal))
                {
                    Console.WriteLine("96: Invalid PK Credentials");
                    return;
                }
                // Kiểm tra PK độ dài
                if (credentials.Length != 22)
                {
                    Console.WriteLine("95 :Unauthorised PK");
                    return;
                }
                // Đường dẫn thư mục lưu file signed: Không bắt buộc tham số


                savedPath = args.Length > 3 ? args[3] : null;
                // Lấy đường dẫn pkcs11_library trên appconfig
                string pkcs11LibraryPath = ConfigurationManager.AppSettings["PKCS11_LIBRARY"];

                // Kiểm tra
                if (string.IsNullOrEmpty(pkcs11LibraryPath))
                {
                    Console.WriteLine("94: Please config pkcs#11 driver in app.config");
                    return;
                }


                // Gọi hàm util Loadtoken kiểm tra kết nối smartcard
                JsonSigner jsonSigner = TokenHandle.LoadToken(pkcs11LibraryPath, pin);

                if (jsonSigner == null)
                {
                    Console.WriteLine("93: Not found usb token");
                    return;
                }


                // Đọc dữ liệu của file đầu vào
                string data = File.ReadAllText(filePath);

                if (string.IsNullOrEmpty(data))
                {
                    Console.WriteLine("92: File content is null");
                    return;
                }

                // Trim dữ liệu đầu vào
                data = data.Trim();

               if (IsInputFileSigned(data))
                {
                    Console.WriteLine("91: Input file is already signed");
                    return;
                }
                // Ký đầu vào
                string signed = jsonSigner.Sign(data);

                if (!string.IsNullOrEmpty(signed))
                {
                    Console.WriteLine("00: Sign successfully");
                    string path = "";
                    if (string.IsNullOrEmpty(savedPath))
                    {
                        path = Path.GetDirectoryName(filePath);

                    }
                    else
                    {
                        path = savedPath;
                    }
                    File.WriteAllText(Path.Combine(path, Path.GetFileNameWithoutExtension(filePath) + "Signed.json"), signed);
                }else
                {
                    Console.WriteLine("90: sign failed");
                }         
            }
            catch (Exception e)
            {
                Console.WriteLine("80: " + e);
            }
        }

        public static bool IsInputFileSigned(string data)
        {
            return data.Contains("startSignature") || data.Contains("startCertificate");
        }
    }
}
