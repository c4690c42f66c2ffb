using System;
using System.Text;
using System.Security.Cryptography;

/// <summary>
/// Summary description for MD5Hash
/// </summary>
public class MD5Hash
{    
    public static string getMd5Hash(string input)
    {
        MD5 md5Hash = MD5.Create();
        // Convert the input string to a byte array and compute the hash.
        byte[] data = md5Hash.ComputeHash(Encoding.Default.GetBytes(input));

        // Create a new Stringbuilder to collect the bytes
        // and create a string.
        StringBuilder sBuilder = new StringBuilder();

        // Loop through each byte of the hashed data 
        // and format each one as a hexadecimal string.
        for (int i = 0; i < data.Length; i++)
        {
         sBuilder.Append(data[i].ToString("x2"));
        }

        // Return the hexadecimal string.
        return sBuilder.ToString();        
    }

    public static bool verifyMd5Hash(string input, string hash)
    {
        // Create a StringComparer an compare the hashes.        
        if (string.Compare(getMd5Hash(input), hash, StringComparison.OrdinalIgnoreCase) == 0)        
        {
         return true;
        }
        else        
        {
         return false;
        }
    }
}
