using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace psm_u_data
{
    /// <summary>
    /// Sends one query, then reads a 3-byte count of parts followed by that many parts of up to 900
    /// bytes each.
    /// </summary>
    public class psm_client
    {
        public void SendDataToServer(string server, int port, string query, ref string otvet)
        {
            try
            {      
                IPHostEntry hostEntry = Dns.GetHostEntry(server);                

                int idAddr = hostEntry.AddressList.Length > 1 ? 1 : 0;
                // Takes the second resolved address when there is one, otherwise the first.
                IPAddress ipAddress = hostEntry.AddressList[idAddr];

                // создаём endpoint используя IP-адрес и номер порта
                IPEndPoint ipEndPoint = new IPEndPoint(ipAddress, port);

                // создаём сокет для соединения 
                Socket socket = new Socket(ipAddress.AddressFamily, SocketType.Stream,
                                           ProtocolType.Tcp);

                // соединяемся с сервером
                socket.Connect(ipEndPoint);

                // преобразуем запрос в байты
                byte[] data = Encoding.UTF8.GetBytes(query);

                // отправляем запрос
                int bytesSent = socket.Send(data);

                int LastBufferLen = 900;

                //Получаем число частей ответа
                byte[] bytes = new byte[3];
                // The count is 1 to 3 UTF-8 digits sent ahead of the data. A partial read or
                // non-digits make int.Parse throw.
                int bytesRec = socket.Receive(bytes);
                string s = Encoding.UTF8.GetString(bytes, 0, bytesRec);
                // LenAll is the number of parts, not a byte count. Each Receive below counts as
                // one part, whatever its size.
                int LenAll = int.Parse(s);
                
                    byte[] bytes2 = new byte[LastBufferLen];
                    List<byte> all =new List<byte>();
                //числов частей передачи
                   
                    for (int ind=0;ind<LenAll;ind++)
                    {
                        bytesRec = socket.Receive(bytes2, bytes2.Length, SocketFlags.None);
                        // Only the bytes actually received are kept; the buffer keeps its full size.
                        all.AddRange(bytes2.Take(bytesRec));                                                
                    }
                
                if (all.Count > 0)
                {
                    otvet = UTF8Encoding.UTF8.GetString(all.ToArray(), 0, all.Count);
                    // Line breaks are stripped from the whole reply, including ones inside the
                    // payload.
                    otvet = otvet.Replace("\r\n","");
                }
                socket.Shutdown(SocketShutdown.Both);
                socket.Close();
            }
            catch(Exception e) {
                // Every failure, from DNS lookup to parsing, ends here. The socket is not closed
                // on this path.
                otvet = "Сервер не отвечает..." + '\n' +
                       "Проверьте соединение." + '\n' +
                 "Сервер: " + server.ToString() + '\n' +
                 " порт: " + port.ToString() + '\n' +
                 "ошибка: " + e.Message;
            }           
        }

    }
}
