using System;
using System.IO;
using System.Text;
using System.Security.Cryptography;

namespace QuaroZo.Commons
{
  /// <summary>
  /// Kryptographiefunktionen
  /// </summary>
  public static class Cryptography
  {
    #region Private Konstanten

    /// <summary>
    /// Für Wide Char 16Bit Key!
    /// </summary>
    static Byte[] KEY = Encoding.Unicode.GetBytes("KEY_PLACEHOLDER0");
    static Byte[] INITIALIZING_VECTOR = Encoding.Unicode.GetBytes("IV_PLACE");

    #endregion Private Konstanten

    #region Public Methoden

    /// <summary>
    /// Decrypt a previously encrypted string.
    /// </summary>
    /// <param name="pEncryptedBytes">String to decrypt expresed as a byte stream.</param>
    public static string Decrypt(Byte[] pEncryptedBytes)
    {
      UTF8Encoding lUTF8Encoding = new UTF8Encoding();
      Byte[] lBuffer;
      int lRead = 0, lCount;
      using (RijndaelManaged lRijndael = new RijndaelManaged())
      using (ICryptoTransform lDecryptor = lRijndael.CreateDecryptor(KEY, INITIALIZING_VECTOR))
      using (CryptoStream lCryptoStream = new CryptoStream(new MemoryStream(pEncryptedBytes), lDecryptor, CryptoStreamMode.Read))
      {
        lBuffer = new Byte[pEncryptedBytes.Length];
        // Read may return fewer bytes than asked for, so it is called until the stream ends.
        while ((lCount = lCryptoStream.Read(lBuffer, lRead, lBuffer.Length - lRead)) > 0)
          lRead += lCount;
      }

      return lUTF8Encoding.GetString(lBuffer).Replace("\0", String.Empty);
    }

    /// <summary>
    /// Encrypt a string using Rijndael.
    /// </summary>
    /// <param name="pStringToEncrypt">String to encrypt as byte stream.</param>
    public static Byte[] Encrypt(String pStringToEncrypt)
    {
      UTF8Encoding lUTF8Encoding = new UTF8Encoding();
      Byte[] lBuffer;
      ICryptoTransform lEncryptor = new RijndaelManaged().CreateEncryptor(KEY, INITIALIZING_VECTOR);
      MemoryStream memoryStream = new MemoryStream();
      CryptoStream lCryptoStream = new CryptoStream(memoryStream, lEncryptor, CryptoStreamMode.Write);

      lBuffer = lUTF8Encoding.GetBytes(pStringToEncrypt);
      lCryptoStream.Write(lBuffer, 0, lBuffer.Length);
      lCryptoStream.FlushFinalBlock();
      lCryptoStream.Close();

      return memoryStream.ToArray();
    }

    /// <summary>
    /// Decrypt a string from hex code.
    /// </summary>
    /// <param name="cipherTextInHexCode"></param>
    public static String DecryptHex(String cipherTextInHexCode)
    {
      return Decrypt(Hex2Bytes(cipherTextInHexCode, cipherTextInHexCode.Length / 2));
    }

    /// <summary>
    /// Encrypt a string to hex code.
    /// </summary>
    /// <param name="toEncrypt"></param>
    public static String EncryptHex(String toEncrypt)
    {
      return Bytes2Hex(Encrypt(toEncrypt));
    }

    #endregion Public Methoden

    #region Private Methoden

    /// <summary>
    /// Convert a byte to hex code.
    /// </summary>
    /// <param name="ch"></param>
    private static char[] Byte2Hex(byte ch)
    {
      char[] result = new char[2];
      char[] tmpHex = new char[2];

      try
      {
        tmpHex[0] = (char)(ch / 16);
        tmpHex[1] = (char)(ch % 16);

        for (int i = 0; i < 2; i++)
        {
          if (tmpHex[i] >= 0 && tmpHex[i] <= 9)
            result[i] = (char)(0x30 + tmpHex[i]);
          else
            result[i] = (char)(0x41 + tmpHex[i] - 10);
        }
      }
      catch (Exception error)
      {
        throw error;
      }

      return result;
    }

    private static byte Hex2Byte(char[] charHex)
    {
      int result = 0;

      try
      {
        for (int i = 0; i < 2; i++)
        {
          if (charHex[i] >= 0x30 && charHex[i] <= 0x39)
            result = (result << 4) + (charHex[i] - 0x30);
          else if (charHex[i] >= 0x41 && charHex[i] <= 0x46)
            result = (result << 4) + (charHex[i] - 0x41 + 10);
          else
            break;
        }
      }
      catch (Exception error)
      {
        throw error;
      }

      return (byte)result;
    }

    private static string Bytes2Hex(byte[] bytes)
    {
      string result = string.Empty;
      char[] hex = new char[2];
      try
      {
        int bytesLength = bytes.Length;

        for (int i = 0; i < bytesLength; i++)
        {
          // Get the hex number.
          hex = Byte2Hex(bytes[i]);
          result = result + hex[0].ToString() + hex[1].ToString();
        }
      }
      catch (Exception error)
      {
        throw error;
      }

      return result;
    }

    private static byte[] Hex2Bytes(string Hex, int bytesSize)
    {
      byte[] bytes = new byte[bytesSize];
      char[] charHex = new char[2];
      try
      {
        for (int i = 0; i < bytesSize; i++)
        {
          // Get the hex
          charHex = Hex.ToCharArray(i * 2, 2);
          // Convert the hex individual. 
          bytes[i] = Hex2Byte(charHex);
        }
      }
      catch (Exception error)
      {
        throw error;
      }

      return bytes;
    }

    #endregion Private Methoden
  }
}
