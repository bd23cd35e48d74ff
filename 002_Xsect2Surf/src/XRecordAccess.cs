/*
 * Stores a collection of cross-section sets in the drawing database as binary-serialized data.
 * GetLinkDictionaryId finds or creates a two-level dictionary under the named objects dictionary
 * and returns the inner one's id, which the other methods take as xsectDictId.
 * StoreObjectInExtensionDictionary serializes the collection, splits the bytes with ChunkStream
 * and writes them to one Xrecord under a fixed key through SaveXRecord. getObjectfromXRecord finds
 * that record, joins the chunks in order and deserializes them through DomainBinder, which limits
 * the types that may be created. Each database method runs in its own transaction.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.IO;
using Autodesk.AutoCAD;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.ApplicationServices;



namespace Xsect2Surf
{
   public  class XRecordAccess
    {
        //Set an application ID, basically a fancy Extension Dictionary name.
		    private const string kCompanyDict = "DRAVANIA";
		    /// <summary>
		    /// Together with the outer name above, these give the path from the named objects
		    /// dictionary to the outer dictionary, then this inner dictionary, then the Xrecord
		    /// under kXSECTkey.
		    /// </summary>
		    private const string kApplicationDict = "XSECT2SURF";
		    private const string kXSECTkey = "XSECTSETS";
		
		    /// <summary>
		    /// Bytes per binary chunk: a 300-byte stream becomes chunks of 127, 127 and 46 bytes.
		    /// </summary>
		    private const int MAX_CHUNK_LENGTH = 127;
		
		    /// <summary>
		    /// Returns the inner dictionary's id and creates whichever of the two dictionaries is
		    /// missing when createIfNotExisting is true. When it is false and either dictionary is
		    /// missing, the method returns ObjectId.Null without committing. Nothing has been
		    /// written at that point, so the database stays unchanged.
		    /// </summary>
		    public ObjectId GetLinkDictionaryId( Database db, bool createIfNotExisting)
		    {


                ObjectId objId = ObjectId.Null;
                using (Transaction trans = db.TransactionManager.StartTransaction())
                {
                    DBDictionary nod = (DBDictionary)trans.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead);
                    if (!nod.Contains(kCompanyDict))
                    {
                        if (!createIfNotExisting)
                            return ObjectId.Null;

                        DBDictionary rootDict = new DBDictionary();
                        // The dictionary was opened for read, so it must be upgraded before SetAt;
                        // each new dictionary is added to the transaction after SetAt so it is
                        // committed with its owner.
                        nod.UpgradeOpen();
                        nod.SetAt(kCompanyDict, rootDict);
                        trans.AddNewlyCreatedDBObject(rootDict, true);

                        DBDictionary appDict = new DBDictionary();
                        // SetAt returns the id of the entry it adds, which becomes the method's
                        // result.
                        objId = rootDict.SetAt(kApplicationDict, appDict);
                        trans.AddNewlyCreatedDBObject(appDict, true);
                    }
                    else
                    {
                        DBDictionary rootDict = (DBDictionary)trans.GetObject(nod.GetAt(kCompanyDict), OpenMode.ForRead);
                        if (!rootDict.Contains(kApplicationDict))
                        {
                            if (!createIfNotExisting)
                                return ObjectId.Null;

                            DBDictionary appDict = new DBDictionary();
                            rootDict.UpgradeOpen();
                            objId = rootDict.SetAt(kApplicationDict, appDict);
                            trans.AddNewlyCreatedDBObject(appDict, true);
                        }
                        else
                            objId = rootDict.GetAt(kApplicationDict);
                    }
                    trans.Commit();
                }
                return objId;

      
            }

            /// <summary>
            /// Deletes the entry under key from the given dictionary. The transaction is committed
            /// only when the key exists, so a missing key leaves the database unchanged.
            /// </summary>
            public void removeXrecord(ObjectId xsectDictId, Database db, string key)
            {
                using (Transaction trans = db.TransactionManager.StartTransaction())
                {
                    using (DBDictionary dict = trans.GetObject(xsectDictId, OpenMode.ForWrite, false) as DBDictionary)
                    {
                        if (dict.Contains(key))
                        {
                            dict.Remove(key);
                            trans.Commit();
                        }
                    }
                }
            }

   
        /// <summary>
        ///  Chunk out the memory stream and place it in an array of byte arrays.
        /// </summary>
        /// <param name="stream"></param>
        /// <returns></returns>
		    public  static byte[][] ChunkStream(System.IO.MemoryStream stream)
    		{
	    		// The chunk count rounds up so that a final partial chunk gets a slot; an empty
	    		// stream gives a zero-length array.
	    		int totalChunks = (int)System.Math.Ceiling((decimal)stream.Length / MAX_CHUNK_LENGTH);
                byte[][] chunks = new byte[totalChunks][];

			    // Serialization leaves the stream positioned at its end, so reading must start
			    // again from the beginning.
			    stream.Position = 0;
                int chunkCount = 0;
			
			    int remainingBytes = (int) stream.Length;
                while (remainingBytes > 0)
                {
                    int currentLength = MAX_CHUNK_LENGTH;

                    if (currentLength > remainingBytes)
                        currentLength = remainingBytes;

                    byte[] currentBuffer = new byte[currentLength];

                    int bytesRead = stream.Read(currentBuffer, 0, currentLength);

                    if (bytesRead == 0) 
						    break;

                    chunks[chunkCount] = currentBuffer;

                    chunkCount++;
                    // Each chunk holds MAX_CHUNK_LENGTH bytes except possibly the last, which
                    // holds only the bytes that remain.
                    remainingBytes -= bytesRead; 
				
			    }
			    return chunks;

		    }
        /// <summary>
        ///  store the XSectionSets into an XRecord.
        /// </summary>
        /// <param name="xsectDictId">objectId of the dictionary</param>
        /// <param name="db"></param>
        /// <param name="o"></param>
        /// <returns></returns>
            public ObjectId StoreObjectInExtensionDictionary(ObjectId xsectDictId, Database db, ObservableCollection<XSectionSet> o)
		    {
			   
                    // This stays ObjectId.Null when serialization gives no chunks, in which case
                    // nothing is written.
                    ObjectId xrecord = ObjectId.Null;


                    using (System.IO.MemoryStream objStream = new System.IO.MemoryStream())
			    {
                        
				        System.Runtime.Serialization.Formatters.Binary.BinaryFormatter bformatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
				        // The whole collection is serialized into one stream, including every set,
				        // cross-section and point it reaches.
				        bformatter.Serialize(objStream, o);
				        byte[][] chunks =  ChunkStream(objStream);
				
				        if (chunks.Length > 0)
					    {
                            List<TypedValue> xrecords = new List<TypedValue>();
							
						    // Record layout is a text value holding the collection's type name,
						    // followed by the binary chunks in stream order. The reader requires
						    // the first value to be text and appends the chunks in this same
						    // order.
						    xrecords.Add(new TypedValue((int)DxfCode.Text, o.GetType().FullName));
						    int i;
						    for (i = 0; i < chunks.Length; i++)
						    {
							    xrecords.Add(new TypedValue((int)DxfCode.BinaryChunk, chunks[i]));
						    }

						    ResultBuffer buffer = new ResultBuffer(xrecords.ToArray());
						    // The data is saved under a fixed key, so each save replaces the
						    // previous data in that dictionary.
						    xrecord = SaveXRecord(xsectDictId, buffer, db, kXSECTkey);
					    }
				
			    }
			
			    return xrecord;
		    }

            /// <summary>
            /// Overwrites the Data of an existing Xrecord under key, or creates a new one and adds
            /// it to both the dictionary and the transaction. In either case it commits and returns
            /// that record's id.
            /// </summary>
            private static ObjectId SaveXRecord(ObjectId xsectDictId,  ResultBuffer buffer,  Database db,  string key)
		    {
                using (Transaction trans = db.TransactionManager.StartTransaction())
			    {
                    using (DBDictionary dict = trans.GetObject(xsectDictId, OpenMode.ForWrite) as DBDictionary)
				    {

                        if (dict.Contains(key))
					    {
                            Xrecord currentXrecord = (Xrecord)trans.GetObject(dict.GetAt(key), OpenMode.ForWrite);
						    currentXrecord.Data = buffer;
						    trans.Commit();

                            return currentXrecord.ObjectId;
					    }
					    else
					    {

                            Xrecord xrecords = new Xrecord();
						    xrecords.Data = buffer;

                            dict.SetAt(key, xrecords);
						    trans.AddNewlyCreatedDBObject(xrecords, true);
						    trans.Commit();

                            return xrecords.ObjectId;
					    }
				    }
			    }
		    }
	

            /// <summary>
            /// Returns null when the record is absent, has no data, or its first value is not text,
            /// and also when the deserialized object is not this collection type.
            /// </summary>
            public ObservableCollection<XSectionSet> getObjectfromXRecord(ObjectId xsectDictId, Database db)
            {
             
                ObservableCollection<XSectionSet> obj = null;

                System.Runtime.Serialization.Formatters.Binary.BinaryFormatter bFormatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
                // The binder checks each type named in the stream before it is created and throws
                // SerializationException for any type it does not accept.
                bFormatter.Binder = new DomainBinder();

                // The record is read inside a transaction of its own, which keeps it open after the
                // lookup's transaction has ended.
                using (Transaction trans = db.TransactionManager.StartTransaction())
                using (Xrecord xrecord = FindXRecordInExtensionDictionary(xsectDictId, kXSECTkey, db))
                {

                    if (xrecord != null)
                    {
                        int read = 0;

                        using (ResultBuffer buffer = xrecord.Data)
                        {
                            if (buffer != null)
                            {
                                using (MemoryStream objStream = new MemoryStream())
                                {
                                    TypedValue[] tvs = buffer.AsArray();
                                    if (tvs != null)
                                    {
                                        // Only the first value's type code is checked; the type
                                        // name it holds is not compared with anything.
                                        TypedValue tv = tvs[0];

                                        if (tv.TypeCode == (short)DxfCode.Text)
                                        {
                                            // Start at 1 as 0 is the text key.
                                            for (int i = 1; i < tvs.Length; i++)
                                            {
                                                // Values that are not binary chunks are skipped, and
                                                // the chunks are appended in record order to rebuild
                                                // the original byte stream.
                                                if (tvs[i].TypeCode == (short)DxfCode.BinaryChunk)
                                                {
                                                    byte[] bytes = (byte[])tvs[i].Value;
                                                    read = bytes.Length;
                                                    objStream.Write(bytes, 0, read);
                                                }
                                            }

                                            // The stream is rewound after writing so that
                                            // deserialization reads from the first byte.
                                            objStream.Position = 0;
                                            obj = bFormatter.Deserialize(objStream) as ObservableCollection<XSectionSet>;
                                        }
                                    }
                                }
                            }

                        }
                    }
                    trans.Commit();
      
      
            
            
            
                }

                return obj;
        
        
        }

        /// <summary>
        /// Opens the dictionary for read and returns the Xrecord under the key, also opened for
        /// read, or null when the key is absent. The transaction is committed only when the record
        /// is found.
        /// </summary>
        public Xrecord FindXRecordInExtensionDictionary(ObjectId xsectDictId,  string xRecordKey, Database db)
    	{
            using (Transaction trans = db.TransactionManager.StartTransaction())
		    {
                using (DBDictionary dict = trans.GetObject(xsectDictId, OpenMode.ForRead, false) as DBDictionary)
				    {
                        if (dict.Contains(xRecordKey))
					    {
                            Xrecord xrecord = trans.GetObject(dict.GetAt(xRecordKey), OpenMode.ForRead) as Xrecord;
						    trans.Commit();
						
						    return xrecord;
					    }
					    return null;
				    
				    }
			    }
		    }
		
		    // Used to compare the types as files names can be different from build to build.
            internal class DomainBinder : SerializationBinder
		    {
			    /// <summary>
			    /// Cuts the assembly name at its first comma, so a full name with version, culture
			    /// and key and a bare simple name both reduce to the simple name. It then compares
			    /// that name with the simple name of each loaded assembly. The first assembly that
			    /// matches decides the outcome: the type must exist there and pass IsStoredType,
			    /// otherwise SerializationException is thrown.
			    /// </summary>
			    public override System.Type BindToType(string assemblyName, string typeName)
			    {
				
				    //can be a full assemblyName format with version and the key
				    //or a a partially name with assemblyname and namespace without version
				
				    var assName = System.Text.RegularExpressions.Regex.Replace(assemblyName, ",.*", "");
				    var allAssemblies = AppDomain.CurrentDomain.GetAssemblies();
				    foreach(var ass in allAssemblies)
				    {

                        if (assName == ass.FullName.Split(',')[0])
                        {
                            Type found = ass.GetType(typeName);
                            if (found != null && IsStoredType(found))
                                return found;
                            break;
                        }
				    }
				    throw new SerializationException("Unexpected type in cross-section data: " + typeName);
				
			    }

                // Only the types that make up a stored collection of cross-section sets are accepted.
                private static bool IsStoredType(Type t)
                {
                    // Arrays are judged by their element type, recursively, so an array of an
                    // accepted type is accepted.
                    if (t.HasElementType)
                        return IsStoredType(t.GetElementType());

                    // A generic type passes only if every type argument passes, and then its
                    // definition is checked. For example, ObservableCollection of XSectionSet
                    // passes when XSectionSet does, because ObservableCollection<> is listed
                    // below.
                    if (t.IsGenericType)
                    {
                        foreach (Type arg in t.GetGenericArguments())
                        {
                            if (!IsStoredType(arg))
                                return false;
                        }
                        t = t.GetGenericTypeDefinition();
                    }

                    // Any type declared in the same assembly as XSectionSet is accepted.
                    if (t.Assembly == typeof(XSectionSet).Assembly)
                        return true;

                    if (t.IsPrimitive || t == typeof(string) || t == typeof(decimal) || t == typeof(Guid) || t == typeof(DateTime))
                        return true;

                    // Nested types are traced to their outermost declaring type, so types declared
                    // inside the three listed collections are accepted along with the collections
                    // themselves.
                    Type outer = t;
                    while (outer.DeclaringType != null)
                        outer = outer.DeclaringType;

                    return outer == typeof(ObservableCollection<>) || outer == typeof(Collection<>) || outer == typeof(List<>);
                }
		    }

			
    }
}
