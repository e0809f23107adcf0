using System;
using System.IO;
using System.IO.Compression;
using System.Text;
 
namespace psm_u_data
{
    /// <summary>
    /// GZip helpers for byte arrays and for strings carried as Base64.
    /// </summary>
    public static class StringExtension
    {
        /// <summary>
        /// GZIP-сжатие
        /// </summary>
        /// <param name="buffer">Массив</param>
        public static Byte[] GZipCompress(Byte[] buffer, CompressionMode mode)
        {
            // режим сжатия
            if (mode == CompressionMode.Compress)
            {
                // создаём выходной поток
                using (MemoryStream destination = new MemoryStream())
                {
                    // создаём поток архивации поверх выходного потока
                    using (GZipStream compressor = new GZipStream(destination, CompressionMode.Compress))
                    // создаём входной поток данных
                    using (MemoryStream source = new MemoryStream(buffer))
                    {
                        // копируем входящий поток в поток архивации
                        source.CopyTo(compressor);
                    }

                    // получаем сжатый массив байтов из выходного потока
                    return destination.ToArray();
                }
            }
            // иначе это режим распаковки, но точно такой же код,
            // как для примера со строками, лишь с той разницей,
            // что тут мы не используем кодировки для получения массива байтов
            else
            {
                // Decompress branch. Any mode other than Compress ends up here.
                using (MemoryStream destination = new MemoryStream())
                {
                    // The GZipStream must be disposed before ToArray, so that on compress the gzip
                    // trailer is flushed into destination.
                    using (MemoryStream source = new MemoryStream(buffer))
                    using (GZipStream decompressor = new GZipStream(source, mode))
                    {
                        // Throws InvalidDataException when the input is not gzip data.
                        decompressor.CopyTo(destination);
                    }

                    return destination.ToArray();
                }
            }
        }

        /// <summary>
        /// Метод, сжимающий строку посредством алгоритма GZIP
        /// </summary>
        /// <param name="s">Строка, которую надо сжать</param>
        /// <param name="mode">Желаемый метод: сжатие или разжатие</param>
        /// <param name="encoding">Кодировка строки</param>
        /// <returns></returns>
        public static string GZipCompress(this string s, CompressionMode mode, Encoding encoding)
        {
            // Compressed output is returned as Base64, so the decompress branch expects Base64
            // input.
            if (mode == CompressionMode.Compress)
            {
                // компрессия в 16-ричную строку

                // создаём выходной поток
                using (MemoryStream destination = new MemoryStream())
                {
                    // создаём поток архивации поверх выходного потока, который будет сжимать данные
                    using (GZipStream compressor = new GZipStream(destination, CompressionMode.Compress))
                    // создаём входной поток данных, которые надо сжать
                    using (MemoryStream source = new MemoryStream(encoding.GetBytes(s)))
                    {
                        // копируем один поток в другой посредством потока архивации
                        source.CopyTo(compressor);
                    }
                    // Called after the inner using blocks close, so the compressor has already
                    // written the complete gzip stream.
                    return Convert.ToBase64String(destination.ToArray());
                }

            }
            else
            {
                using (MemoryStream destination = new MemoryStream())
                {
                    // создаём исходный поток из 64-ричной строки
                    using (MemoryStream source = new MemoryStream(Convert.FromBase64String(s)))
                    // создаём поток архивации на том же потоке, но сразу указываем на режим распаковки
                    using (GZipStream decompressor = new GZipStream(source, mode))
                    {
                        // копируем данные из потока архивации в выходной поток назначения
                        decompressor.CopyTo(destination);
                    }

                    // Use the same encoding that compressed the string, or the text comes back
                    // wrong.
                    return encoding.GetString(destination.ToArray());
                }
            }
            
        }
    }
}
