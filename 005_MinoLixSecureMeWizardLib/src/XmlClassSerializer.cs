/*
 * Reads and writes an object as XML through XmlSerializer. The serializer is chosen from the
 * object's runtime type, and success is reported as a bool.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace MinoLix.SecureMe.WizardLib
{
	/// <summary>
	/// Summary description for XmlClassSerializer.
	/// </summary>
	public static class XmlClassSerializer
	{
		/// <summary>
		/// classObject must be non-null, since its type picks the serializer; on success the ref
		/// argument is replaced by the newly read object. A missing file, IOException or
		/// XmlException gives false and leaves classObject unchanged.
		/// </summary>
		public static bool XmlLoadClass(string fileName,ref object classObject) 
		{
			try
			{					
                if (File.Exists(fileName))
                {
                    FileStream fs=new FileStream(fileName,FileMode.Open);
             		XmlSerializer ser = new XmlSerializer(classObject.GetType());
                    classObject = (object)ser.Deserialize(fs);
                    fs.Close();
                }
                else
                {
                    return false;
                }
			}
			catch (IOException ex)
			{
                System.Console.WriteLine(ex.ToString());
				return false;
			}
			catch (XmlException ex)
			{
                System.Console.WriteLine(ex.ToString());
				return false;
			}
			return true;
		}

		public static bool XmlSaveClass(string fileName,ref object classObject) 
		{
		FileStream fs=null;
		StreamWriter textWriter=null;
			try
			{					
                // FileMode.Create replaces any existing file. The finally block closes fs on every
                // path, even after textWriter.Close has already closed it.
                fs=new FileStream(fileName,System.IO.FileMode.Create);
 
                XmlSerializer ser = new XmlSerializer(classObject.GetType());
				textWriter = new StreamWriter(fs);
     			ser.Serialize(textWriter,classObject);
                textWriter.Close();
			}
			catch (IOException ex)
			{
                System.Console.WriteLine(ex.ToString());
				return false;
			}
			catch (XmlException ex)
			{
                System.Console.WriteLine(ex.ToString());
				return false;
			}
			finally
			{
				if (fs != null)
					fs.Close();
			}
			return true;
		}
	}
}
