/*
 * Turns post registers and inventories into a keyed text data file and then into RTF reports,
 * either in-process through Engine.Do or by running reportf.exe with --data, --template and
 * --report arguments. The data writers build nested objects and arrays by hand: InsertData opens a
 * key with { or [, and InsertDatas writes a quoted pair followed by ", " or a closing }. State is
 * shared in static fields. CustomPath sets pathTmp, the data writers set dataFile, and
 * GenerateRegistryRTF or GenerateInventoryRTF set repFile before tryOpenFileRTFReportf reads both.
 * Calls must therefore come in that order.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using System.Reflection;
using GALRIRIX.ReportLib;
using GALRIRIX.UDoc.Reportf; 

namespace GALRIRIX.PostRegisters
{
	public class ReportRtfTemplates
	{
		/// <summary>
		/// Класс с полями файлов данных
		/// </summary>
		public class DataFile
		{
			/// <summary>
			/// Key names used by the inventory writer. GenerateDataFile and the register item
			/// writers write the same names as string literals rather than through these constants.
			/// </summary>
			internal const string KeyIncludes = "Includes";
			internal const string KeyInventory = "Inventory";
			internal const string KeyNamePostOffice = "NamePostOffice";
			internal const string KeyRegisterNumber = "RegisterNumber";
			internal const string KeyFrom = "From";
			internal const string KeyMail = "Mail";
			internal const string KeyName = "Name";
			internal const string KeyZipCode = "ZipCode";
			internal const string KeyAddress = "Address";
			internal const string KeyMailType = "MailType";
			internal const string KeyItemIndex = "N";
			internal const string KeyNumber = "Number";
			internal const string KeyNote = "Note";
			internal const string KeyTotal = "Total";
			internal const string KeyWeight = "Weight";
			internal const string KeyFeeForShipping = "FeeForShipping";
			internal const string KeyPostalNumber = "PostalNumber";
			internal const string KeySpecialNote = "SpecialNote";
			internal const string KeyCount = "Count";
			internal const string KeyDeclaredValue = "DeclaredValue";
			internal const string KeyTitle = "Title";
			internal const string KeySenderInfo = "SenderInfo";
			internal const string KeySenderNaturalPersonName = "SenderNaturalPersonName";
			internal const string KeyDocNumbers = "DocNumbers";
			internal const string KeyCopies = "Copies";
			internal const string KeyLocation = "Location";
			internal const string KeyNameDocument = "NameDocument";
			internal const string KeyNumberExecuted = "NumberExecuted";
			internal const string KeyNumberInbound = "NumberInbound";
			internal const string KeyPages = "Pages";
			internal const string KeyPerformer = "Performer";
			internal const string KeyResolution = "Resolution";
			internal const string KeyDateTransferToPerformer = "DateTransferToPerformer";
			internal const string KeyDateReceiveFromPerformer = "DateReceiveFromPerformer";
			internal const string KeyDateInArchive = "DateInArchive";
			internal const string KeyTypeDocument = "TypeDocument";
			internal const string KeySumFeeForShipping = "SumFeeForShipping";
			internal const string KeySumCODAmount = "SumCODAmount";
			internal const string KeySumAmountOfInsuredValue = "SumAmountOfInsuredValue";
			internal const string KeySumFeeForShippingInWords = "SumFeeForShippingInWords";
			internal const string KeySumCODAmountInWords = "SumCODAmountInWords";
			internal const string KeySumAmountOfInsuredValueInWords = "SumAmountOfInsuredValueInWords";
			internal const string KeyCODAmount = "CODAmount";
			internal const string KeyAmountOfInsuredValue = "AmountOfInsuredValue";
			internal const string KeyDatePrinted = "DatePrinted";
		}

		/// <summary>
		/// Класс с исключениями
		/// </summary>
		public class Exception : System.Exception
		{
			/// <summary>
			/// Carries a user-facing message; OpenFileRTF catches this type and shows its text as a
			/// warning.
			/// </summary>
			public Exception(string s): base(s)
			{
			}
		}

		/// <summary>
		/// Path of the RTF report that reportf.exe writes. When it is empty or null,
		/// tryOpenFileRTFReportf picks a new temp name and stores it here, so later runs reuse that
		/// name until a caller sets it again.
		/// </summary>
		public static string repFile = string.Empty;
		public const string reportf = "reportf.exe";
		public const string typeRtf = ".rtf";
		public const string typeTxt = ".txt";

		/// <summary>
		/// Folder for RTF temp names, set through CustomPath. CreateTmpFile combines it for the
		/// .rtf type, so it must be set before that call.
		/// </summary>
		public static string pathCustomTemplate;
		public static string pathTmp;

		public static string tmp; // Имя выводного файла на печать
		/// <summary>
		/// Set by GenerateDataFileForOutput and GenerateDataInventoryForOutput, then passed to
		/// reportf.exe as --data.
		/// </summary>
		public static string dataFile; // Имя файлов данных

		/// <summary>
		/// Fills the template at tplPath with context through Engine.Do in-process and writes the
		/// result to reportPath. It returns without doing anything when any argument is null or
		/// empty.
		/// </summary>
		public static void Generate( string tplPath, IContext context, string reportPath)
		{
			if ( string.IsNullOrEmpty(tplPath) || context==null || string.IsNullOrEmpty(reportPath)) return;

			// Creates an empty report file when it is missing; the using block disposes the
			// returned stream at once so the writer below can open the file.
			if ( !File.Exists(reportPath) ) using ( File.Create(reportPath) ) { }

			using ( StreamReader sr = new StreamReader(tplPath) )
			using ( StreamWriter w  = new StreamWriter(reportPath) )
			{
				Engine.Do( sr.BaseStream, context, w.BaseStream );
			}			
		}

		/// <summary>
		/// Stores the template folder and the temp folder for RTF names; call it before
		/// CreateTmpFile(typeRtf).
		/// </summary>
		public static void CustomPath(string pathTemplate, string tmppath)
		{
			pathCustomTemplate = pathTemplate;
			pathTmp = tmppath;
		}

        public static string CreateTmpFile(string type)
        {
            return CreateTmpFile(type, null);
        }

        /// <summary>
        /// Takes its file name from Path.GetTempFileName, which also creates an empty .tmp file in
        /// the system temp folder. Only that name is kept, with its extension replaced by type.
        /// </summary>
        public static string CreateTmpFile(string type, string outFName)
		{
			string tmpPath = Path.GetTempFileName();

			// RTF names go into pathTmp. Every other type goes into Config.TheInstance.TmpDir,
			// unless skeleton mode is on and outFName is given.
			if(type.Equals(typeRtf))
				return Path.Combine(pathTmp, 
					string.Format("{0}{1}",Path.GetFileNameWithoutExtension(tmpPath),type));
            else
            {
                if (!Config.TheInstance.SkeletonMode || string.IsNullOrEmpty(outFName))
                    return Path.Combine(Config.TheInstance.TmpDir, 
                        string.Format("{0}{1}", Path.GetFileNameWithoutExtension(tmpPath),type));
                else
                {
                    // In skeleton mode the data file sits beside outFName: "a.result.rtf" becomes
                    // "a.skeleton.result.txt", while "a.rtf" becomes "a.rtf.skeleton.txt".
                    const string RESULT_RTF = ".result.rtf";
                    if (!outFName.EndsWith(RESULT_RTF))
                        return outFName + ".skeleton.txt";
                    string s = outFName.Substring(0, 
                        outFName.Length - RESULT_RTF.Length);
                    return s + ".skeleton.result.txt"; 
                }
            }
		}

        /// <summary>
        /// Looks for reportf.exe in the folder of the executing assembly, not in the working
        /// directory.
        /// </summary>
        public static string GetFullPathExecFile()
        {
            string ExecutablePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
			return Path.Combine(ExecutablePath, reportf);
        }

		/// <summary>
		/// Runs reportf.exe with the current dataFile and repFile, then opens repFile with the
		/// shell. A ReportRtfTemplates.Exception is shown as a warning instead of propagating.
		/// Other exception types, such as a failure to start the process, still propagate.
		/// </summary>
		public static void OpenFileRTF( string templateFilePath)
		{
			string FullPathExecFile = GetFullPathExecFile();
		
			try 
			{
                tryOpenFileRTFReportf(templateFilePath, FullPathExecFile);
				
				tryShellExecute(repFile); 
			}
			catch(ReportRtfTemplates.Exception ex)
			{
				Common.Alert.Warning(null, ex.Message);
			}		
		}

		/// <summary>
		/// Generates in-process with Engine.Do into a new temp .rtf under pathTmp and opens it with
		/// the shell; reportf.exe is not involved.
		/// </summary>
		public static void GenerateAndOpenFileRTF(string tpl, IContext context)
		{
			string file = CreateTmpFile(typeRtf);
			Generate(tpl, context, file);
			tryShellExecute(file);			
		}

		/// <summary>
		/// Checks that reportf.exe and the template exist before running it, turning a missing file
		/// into a ReportRtfTemplates.Exception with a message for the user.
		/// </summary>
		private static void Open_File_RTF_Reportf(
            string templateFilePath, 
            string  FullPathExecFile)
		{
			if ( !File.Exists(FullPathExecFile) )
				throw new ReportRtfTemplates.Exception("Не найден файл reportf.exe");
			if ( !File.Exists(templateFilePath) )
				throw new ReportRtfTemplates.Exception(
					string.Format("Не найден файл шаблона {0}", templateFilePath));
				tryOpenFileRTFReportf(templateFilePath,FullPathExecFile);
		}

		/// <summary>
		/// Runs reportf.exe from the assembly folder without checking whether it or the template
		/// exists.
		/// </summary>
		private static void Open_File_RTF_Reportf(string templateFilePath)
		{
			string FullPathExecFile = GetFullPathExecFile();
			tryOpenFileRTFReportf(templateFilePath,FullPathExecFile);
		}

        /// <summary>
        /// The data file must be written first, because reportf.exe reads dataFile. resultFilePath
        /// becomes repFile and, in skeleton mode, also decides the data file name.
        /// </summary>
        public static void GenerateRegistryRTF(IPostRegister register, 
            string templateFilePath,
            string resultFilePath)
        {
            GenerateDataFileForOutput(register, resultFilePath);
            repFile = resultFilePath;
            Open_File_RTF_Reportf(templateFilePath); 
        }

        /// <summary>
        /// Follows the same order as GenerateRegistryRTF for a list of IInventory: write dataFile,
        /// set repFile, then run reportf.exe.
        /// </summary>
        public static void GenerateInventoryRTF(IList inv, string templateFilePath, string resultFilePath)
        {
            GenerateDataInventoryForOutput(inv,resultFilePath);
            repFile = resultFilePath;
            Open_File_RTF_Reportf(templateFilePath);
        }

		private static void tryOpenFileRTFReportf(
			string templateFilePath, string FullPathExecFile)
		{
            // A missing report path gets a fresh temp .rtf name, saved in repFile so that
            // OpenFileRTF opens the same file afterwards.
            repFile = (repFile == string.Empty || repFile == null) ? 
                CreateTmpFile(typeRtf) : repFile;
			
			Process p = new Process();
			p.StartInfo.FileName = FullPathExecFile; 
			
			// Each path is quoted so that folders containing spaces stay single arguments.
			string format = " --data \"{0}\"" +
							" --template \"{1}\"" +
							" --report \"{2}\"";

			p.StartInfo.Arguments = string.Format(
				format, dataFile, 
                templateFilePath,
				repFile);

			p.Start();
			// Blocks until reportf.exe exits, so the report file exists before the caller opens
			// it.
			p.WaitForExit();		
		}

		private static void tryShellExecute(string file)
		{
			Common.WinAPIWrapper.ShellExecute(file);
		}

		/// <summary>
		/// Writes the register as one top-level object in this order: optional header pairs, From,
		/// the printed date and sums, optional extra info, a Mail array of items, and a Total
		/// object. Null header strings are skipped because InsertDatas calls Replace on its value.
		/// </summary>
		public static void GenerateDataFile(IPostRegister register, string filename)
		{
			using ( StreamWriter sw = new StreamWriter(filename,false) )
			{
				sw.WriteLine("{");

				if ( register.Number != null ) InsertDatas(sw,"RegisterNumber", register.Number,false);
				if ( register.NamePostOffice != null ) InsertDatas(sw,"NamePostOffice",register.NamePostOffice,false); 

				if ( register.From != null ) 
				{
					// From is a nested object closed by the last PersonToDataStream pair; the
					// comma after it separates it from the next key.
					InsertData(sw,"From",true);
					PersonToDataStream(sw, true, register.From);
					sw.WriteLine(",");
				}		

				// ToShortDateString follows the current culture, so the date text depends on the
				// machine's settings.
				string datep = register.DatePrinted.ToShortDateString();
				InsertDatas(sw,"DatePrinted",datep,false);

				InsertDatas(sw,"SumFeeForShipping", 
					Common.StringUtil.FormatCurrency(register.SumFeeForShipping), false);

				InsertDatas(sw,"SumCODAmount", 
					Common.StringUtil.FormatCurrency(register.SumCODAmount), false); 

				InsertDatas(sw,"SumAmountOfInsuredValue", 
					Common.StringUtil.FormatCurrency(register.SumAmountOfInsuredValue), false);

				if ( register.SumFeeForShippingInWords != null ) 
					InsertDatas(sw,"SumFeeForShippingInWords",register.SumFeeForShippingInWords,false);  
				if ( register.SumCODAmountInWords != null ) 
					InsertDatas(sw,"SumCODAmountInWords",register.SumCODAmountInWords,false);   
				if ( register.SumAmountOfInsuredValueInWords != null ) 
					InsertDatas(sw,"SumAmountOfInsuredValueInWords",register.SumAmountOfInsuredValueInWords,false);   

				IPostRegisterExtraInfo info = register as IPostRegisterExtraInfo;
				if ( info!=null)
				{
					if ( info.Title != null ) 
						InsertDatas(sw,"Title", info.Title,false); 
					if ( info.SenderInfo != null ) 
						InsertDatas(sw,"SenderInfo", info.SenderInfo ,false); 					
					if ( info.SenderNaturalPersonName != null ) 
						InsertDatas(sw,"SenderNaturalPersonName", info.SenderNaturalPersonName,false);
				}

				// Opens the Mail array; the previous pair ended with ", " so no separator is
				// needed here.
				InsertData(sw,"Mail",false);

				int i = 0;
				// Items implementing IPostRegisterItem are checked first. Items of neither type
				// are skipped and do not advance the index: for example, items [outgoing, other,
				// inbound] get indexes 1 and 2.
				foreach(object item in register.Items)
				{
					if ( typeof(IPostRegisterItem).IsAssignableFrom(item.GetType()) )
					{
						i++;
						PostalCommunicationItem(sw, i, item as IPostRegisterItem);
					}
					else if ( typeof(IInBoundRegisterItem).IsAssignableFrom(item.GetType()) )
					{
						i++;
						PostalCommunicationItem(sw, i, item as IInBoundRegisterItem);
					}

				}

				// Closes the Mail array; the trailing comma leads into Total.
				sw.WriteLine("],");

				InsertData(sw,"Total",true);

				// With items, Total holds Count and is closed by InsertDatas. Without items, Total
				// is written as an empty object {}. The final brace closes the top-level object.
				if ( i > 0 )
				{
					InsertDatas(sw,"Count",i.ToString(),true);
				}
				else
					sw.WriteLine("}"); 

				sw.WriteLine("}");
			}
		}

		/// <summary>
		/// Writes an inbound item as one object of its string fields. Unlike outgoing items, it
		/// writes no N index.
		/// </summary>
		private static void PostalCommunicationItem(StreamWriter sw, int i, IInBoundRegisterItem item)
		{
			if ( i > 1 ) sw.WriteLine(",");

			sw.Write("{");
			// Every public property whose value is null is set to string.Empty on the item itself.
			// Writing therefore changes the item, and InsertDatas below never gets null.
			PropertyInfo[] properties =  item.GetType().GetProperties();
			foreach(PropertyInfo p in properties) 
			{
				if ( p.GetValue(item, null) == null ) p.SetValue(item, string.Empty, null);
			}

			InsertDatas(sw,"Copies", item.Copies, false);
			InsertDatas(sw,"Location", item.Location, false);
			InsertDatas(sw,"NameDocument", item.NameDocument, false);
			InsertDatas(sw,"NumberExecuted", item.NumberExecuted, false);
			InsertDatas(sw,"NumberInbound", item.NumberInbound, false);
			InsertDatas(sw,"Pages", item.Pages, false);
			InsertDatas(sw,"Performer", item.Performer, false);
			InsertDatas(sw,"Resolution", item.Resolution, false);
			InsertDatas(sw,"DateInArchive", item.DateInArchive, false);
			InsertDatas(sw,"DateReceiveFromPerformer", item.DateReceiveFromPerformer, false);
			InsertDatas(sw,"DateTransferToPerformer", item.DateTransferToPerformer, false);
			// TypeDocument is the last pair and closes the item object.
			InsertDatas(sw,"TypeDocument", item.TypeDocument, true);
		}

		/// <summary>
		/// Writes an outgoing item: index N and the recipient fields, then Note and the money
		/// fields when the item also implements their interfaces, and Number last to close the
		/// object.
		/// </summary>
		private static void PostalCommunicationItem(StreamWriter sw, int i, IPostRegisterItem item)
		{
			// Items after the first are preceded by a comma line; the caller's counter i drives
			// this, so it must start at 1.
			if ( i > 1 ) sw.WriteLine(",");

			sw.Write("{");
			InsertDatas(sw,"N", i.ToString(), false);

			PersonToDataStream(sw, false, item.To);

			IPostRegisterItemWithNote itemWithNote =  item as IPostRegisterItemWithNote;
			if ( itemWithNote != null ) 
			{
				InsertDatas(sw,"Note", itemWithNote.Note, false);
			}

			IPostOutcomingExtraFields itemOutcoming = item as IPostOutcomingExtraFields;
			if ( itemOutcoming != null ) 
			{
				// Weight goes through FormatCurrency like the money amounts, so it is printed in
				// the same number format.
				InsertDatas(sw,"Weight",
					Common.StringUtil.FormatCurrency(itemOutcoming.Weight), 
					false);

				InsertDatas(sw,"FeeForShipping", 
					Common.StringUtil.FormatCurrency(itemOutcoming.FeeForShipping),
					false);

				InsertDatas(sw,"CODAmount", 
					Common.StringUtil.FormatCurrency(itemOutcoming.CODAmount), 
					false);

				InsertDatas(sw,"AmountOfInsuredValue", 
					Common.StringUtil.FormatCurrency(itemOutcoming.AmountOfInsuredValue), 
					false);

				InsertDatas(sw,"PostalNumber", itemOutcoming.PostalNumber, false);
				InsertDatas(sw,"SpecialNote", itemOutcoming.SpecialNote, false);
				InsertDatas(sw,"DocNumbers", "\\\\f1 " + itemOutcoming.DocNumbers, false);
			}

			InsertDatas(sw,"Number", item.Number, true); 
		}

		/// <summary>
		/// Writes Name, Address and ZipCode. finalize closes the enclosing object after ZipCode;
		/// From needs this, but items do not, because more pairs follow.
		/// </summary>
		private static void PersonToDataStream(StreamWriter sw, bool finalize, IObjectOfPostalCommunication o)
		{
			InsertDatas(sw,"Name", o.Name, false); 
			InsertDatas(sw,"Address", o.AddressLine, false);
			InsertDatas(sw,"ZipCode", o.ZipCode, finalize);		
		}

		/// <summary>
		/// Writes to a temp data file chosen by CreateTmpFile and records its path in dataFile.
		/// </summary>
		public static void GenerateDataFile(IPostRegister register)
		{
            GenerateDataFileForOutput(register, null);
		}

        public static void GenerateDataFileForOutput(IPostRegister register, string outFName)
        {
            dataFile = CreateTmpFile(typeTxt, outFName);
            GenerateDataFile(register, dataFile);
        }

        public static void GenerateDataInventory(IList inv)
        {
            GenerateDataInventoryForOutput(inv, null);
        }

        /// <summary>
        /// Writes an object with one Inventory array that holds the entries of every IInventory in
        /// inv. Each inventory can add several entries, one per sender.
        /// </summary>
        public static void GenerateDataInventoryForOutput(IList inv, string outFName)
        {
            dataFile = CreateTmpFile(typeTxt, outFName);
            using (StreamWriter sw = new StreamWriter(dataFile, false))
            {
                int i = 0;
                sw.WriteLine("{");
                InsertData(sw, DataFile.KeyInventory, false);
                foreach (IInventory o in inv)
                {
                    i++;
                    GenerateDataInventory(sw, o);
                    // Leaves out the comma after the last inventory, so the array closes right
                    // after its final entry.
                    if (i < inv.Count)
                        sw.WriteLine(",");
                }
                sw.WriteLine("]");
                sw.WriteLine("}");
            }

        }

        /// <summary>
        /// Item written when an inventory has no items, so Includes is never empty and Total shows
        /// count 1 and declared value 1. It is created on first use and kept in
        /// defaultInventoryItem.
        /// </summary>
        private static Mock.InventoryItem defaultInventoryItem = null;
        private static Mock.InventoryItem DefaultInventoryItem
        {
            get
            {
                if (defaultInventoryItem == null)
                {
                    defaultInventoryItem = new Mock.InventoryItem();
                    defaultInventoryItem.m_Count = 1;
                    defaultInventoryItem.m_DeclaredValue = 1;
                    defaultInventoryItem.m_Number = "1";
                    defaultInventoryItem.m_Subject = "";
                }
                return defaultInventoryItem;
            }
        }

        /// <summary>
        /// Writes one object per sender string in SenderList. Each repeats the same post office,
        /// container name, recipient and items, with that sender as From. An empty SenderList
        /// writes nothing.
        /// </summary>
        public static void GenerateDataInventory(StreamWriter sw, IInventory inventory)
        {
            bool isFirstFrom = true;
            foreach (string senderAsFrom in inventory.SenderList)
            {
                if (!isFirstFrom) sw.WriteLine(",");
                sw.WriteLine("{");
                InsertDatas(sw, DataFile.KeyNamePostOffice, inventory.NamePostOffice, false);
                InsertDatas(sw, DataFile.KeyMailType, inventory.NameContainer, false);

                // Mail holds only the recipient and is closed by the Address pair.
                InsertData(sw, DataFile.KeyMail, true);
                InsertDatas(sw, DataFile.KeyName, inventory.ToName, false);
                InsertDatas(sw, DataFile.KeyAddress, inventory.ToAddress, true);
                sw.WriteLine(",");


                int ItemCount = 0;
                float ItemValue = 0;
                InsertData(sw, DataFile.KeyIncludes, false);

                if (inventory.Items.Count == 0)
                    InventoryItemData(sw, DefaultInventoryItem,
                        ref ItemCount, ref ItemValue);
                else
                    foreach (IInventoryItem item in inventory.Items)
                        InventoryItemData(sw, item,
                            ref ItemCount, ref ItemValue);

                sw.WriteLine("],");

                InsertData(sw, DataFile.KeyTotal, true);

                // Totals are sums over the written items: counts 2 and 3 with values 10.5 and 4
                // give Count 5 and DeclaredValue 14.5. DeclaredValue closes Total when it is
                // positive; otherwise a bare brace does. float.ToString uses the current culture's
                // decimal separator.
                if (ItemCount > 0) InsertDatas(sw, DataFile.KeyCount, ItemCount.ToString(), false);
                if (ItemValue > 0) InsertDatas(sw, DataFile.KeyDeclaredValue, ItemValue.ToString(), true);
                else sw.WriteLine("}");
                
                // From comes after Total and is closed by its single Name pair, then the entry
                // object is closed.
                sw.WriteLine(",");
                InsertData(sw, DataFile.KeyFrom, true);
                InsertDatas(sw, DataFile.KeyName, senderAsFrom, true);
                sw.WriteLine("}");

                isFirstFrom = false;
            }

        }

        /// <summary>
        /// Writes one item object and adds its Count and DeclaredValue to the running totals passed
        /// by reference; ic also decides whether a separating comma comes first.
        /// </summary>
        private static void InventoryItemData(StreamWriter sw, IInventoryItem item,
            ref int ic, ref float iv)
        {
            if (ic > 0) sw.WriteLine(",");

            sw.Write("{");
            InsertDatas(sw, DataFile.KeyItemIndex, item.Number, false);
            InsertDatas(sw, DataFile.KeyName, item.Subject, false);
            InsertDatas(sw, DataFile.KeyCount, item.Count.ToString(), false);
            InsertDatas(sw, DataFile.KeyDeclaredValue, item.DeclaredValue.ToString(), true);

            ic += item.Count;
            iv += item.DeclaredValue;
        }

		/// <summary>
		/// Writes "key": "value" with embedded double quotes escaped as \", then either ", " to
		/// continue the object or } to close it. For example, ("Name", 'say "hi"', true) writes
		/// "Name": "say \"hi\""}. item must not be null, since Replace is called on it.
		/// </summary>
		public static void InsertDatas(StreamWriter sw, string fieldName, string item, bool newLine)
		{
            sw.Write( string.Format( "\"{0}\": \"{1}\"{2}",
                fieldName, item.Replace("\"", "\\\""),
                (newLine ? "}" : ", ")));
        }

        /// <summary>
        /// Writes "key": followed by { when bracket is true or [ otherwise, and ends the line; the
        /// caller closes what it opens.
        /// </summary>
        public static void InsertData(StreamWriter sw, string fieldName, bool bracket)
        {
            sw.WriteLine( string.Format( "\"{0}\": {1}",
                fieldName, (bracket ? "{" : "[") ) );
        }

    }
}
