/*
 * Backs up an install folder and restores it from a zip. CreateBackUp either copies the folder
 * straight to the output, or stages a filtered copy in the temp folder and zips it into the output
 * folder. Restore reverses this: it extracts the zip kept under the input's USER\BACKUP folder
 * into temp, moves the live folder aside to a _RESTORE sibling, and copies the extracted files in.
 * It then resets updates, rewrites the uninstall registry entry, hands each database file with its
 * moved-aside counterpart to DatabaseManager, and deletes that copy. With a BackgroundWorker,
 * progress code 1 means file copied, 2 file considered for the zip, 3 zip entry written or
 * extracted.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Security.AccessControl;
using Telerik.Windows.Zip;
using static System.Environment;

namespace SetupHelper
{
    
    
    class BackUpManager
    {
        private readonly String _inputPath;
        private readonly String _outputPath;
        /// <summary>
        /// Staging folder whose contents are deleted by CreateBackUp with compression and by
        /// Restore, so it must not hold anything else.
        /// </summary>
        private readonly String _tempPath;

        /// <summary>
        /// Optional; when null no progress is reported.
        /// </summary>
        private readonly BackgroundWorker _worker;


        public BackUpManager(String pInputPath, String pOutputPath, String pTempPath, BackgroundWorker pWorkwer = null)
        {
            if (pWorkwer != null)
            {
                this._worker = pWorkwer;

            }
            this._inputPath = pInputPath;
            this._outputPath = pOutputPath;
            this._tempPath = pTempPath;



        }
        public void CreateBackUp(bool isCompress)
        {
            if (isCompress)
            {
                CopyDirectory(_inputPath, _tempPath, "updates", @"User\BACKUP");

                CompressDirectory(_tempPath, Path.Combine(_outputPath, "Cimiratkitolto_backup.zip"));

            }
            else
            {
                CopyDirectory(_inputPath, _outputPath);
            }


        }


        /// <summary>
        /// Appends the time, label, stack trace, message and inner message to a fixed file; any
        /// failure while logging is swallowed so it never replaces the error being reported.
        /// </summary>
        void logError(String mi, Exception ex)
        {
            try
            {
                using (StreamWriter sr = new StreamWriter(@"c:\temp\mplbackup.txt", true))
                {
                    sr.WriteLine("{0} {1}  -  {2}", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString(), mi);
                    sr.WriteLine(ex.StackTrace);
                    sr.WriteLine(ex.Message); if (ex.InnerException != null)
                        sr.WriteLine(ex.InnerException.Message);
                }
            }
            catch
            {


            }
        }

        /// <summary>
        /// The steps must run in this order: the zip lives inside the install folder, so it is
        /// extracted before that folder is moved aside, and the moved-aside copy must still exist
        /// when database files are matched against it.
        /// </summary>
        public void Restore()
        {
            // Temp is wiped so the extracted files start from nothing; the FileMode.OpenOrCreate
            // used during extraction does not truncate existing files.
            if (Directory.Exists(this._tempPath))
                Directory.Delete(this._tempPath, true);

            Directory.CreateDirectory(this._tempPath);


            var di = new DirectoryInfo(_tempPath);
            // Gives temp the install folder's access rules with inheritance from the parent turned
            // on (SetAccessRuleProtection(false, true)); on platforms without folder rules the
            // value is null and nothing is applied.
            DirectorySecurity security = GetAccessControl(_inputPath);
            security?.SetAccessRuleProtection(false, true);


            SetAccessControl(di, security);


            DeCompressZipFile(String.Format(@"{0}\USER\BACKUP\Cimiratkitolto_backup.zip", this._inputPath), this._tempPath, this._worker);

            // The move aside is only attempted when no file under the folder is held open;
            // otherwise the extracted files are copied over the folder in place and no _RESTORE
            // copy exists for the database step.
            if (Directory.Exists(_inputPath))
                if (!IsExisitLockedFile(_inputPath))
                {
                    var isMoveFailed = false;
                    int iTry = 0;

                    // Retries every second: after failed attempts 1 to 59 it sleeps, and the 60th
                    // failure throws, about one minute in all. A leftover _RESTORE is deleted
                    // first because Directory.Move fails when the target exists; if an earlier
                    // attempt already moved the folder, only the access rules are retried.
                    do
                    {

                        try
                        {
                            if (Directory.Exists(_inputPath))
                            {
                                if (Directory.Exists(this._inputPath + "_RESTORE"))
                                    Directory.Delete(this._inputPath + "_RESTORE", true);
                                Directory.Move(_inputPath, _inputPath + "_RESTORE");
                            }
                            var di2 = new DirectoryInfo(this._inputPath + "_RESTORE");
                            SetAccessControl(di2, security);
                            isMoveFailed = false;

                        }
                        catch (Exception ex)
                        {
                            logError("Directory commands", ex);
                            isMoveFailed = true;
                            iTry++;
                            if (iTry < 60)
                            {
                                System.Threading.Thread.Sleep(1000);
                            }
                            else
                            {
                                throw new ApplicationException("", ex);
                            }
                        }
                    } while (isMoveFailed);

                }

            // After the move the install folder is gone, so it is recreated and given temp's
            // access rules before the copy; CopyDirectory also empties it first when it was not
            // moved.
            if (!Directory.Exists(_inputPath))
                Directory.CreateDirectory(_inputPath);

            var di1 = new DirectoryInfo(_inputPath);

            security = GetAccessControl(_tempPath);
            security?.SetAccessRuleProtection(false, true);

            SetAccessControl(di1, security);

            CopyDirectory(this._tempPath, _inputPath);

            // updates is emptied by deleting and recreating it; any error here is ignored.
            try
            {
                Directory.Delete(this._inputPath + @"\updates", true);
                Directory.CreateDirectory(this._inputPath + @"\updates");
            }
            catch (Exception ex)
            {

            }

            //Frissites verzioszamanak kikeresése + rendszerleírásban regisztráció
            try
            {
                String fileVersion = FileVersionInfo.GetVersionInfo(_inputPath + "\\Cimiratkitolto.exe").FileVersion;
                String appName = "DALVORIX Címiratkitöltő " + fileVersion;
                var baseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Environment.Is64BitOperatingSystem ? Microsoft.Win32.RegistryView.Registry64 : Microsoft.Win32.RegistryView.Registry32);
                var subKey = baseKey.OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" + "Cimiratkitolto_is1", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree, System.Security.AccessControl.RegistryRights.FullControl);
                subKey.SetValue("DisplayVersion", fileVersion, Microsoft.Win32.RegistryValueKind.String);
                subKey.SetValue("DisplayName", appName, Microsoft.Win32.RegistryValueKind.String);
                subKey.Close();
                baseKey.Close();
            }
            catch (Exception ex) { };

            // For each .sdf and .dat file in the restored adatbazisok folder that also exists in
            // _RESTORE\adatbazisok, DatabaseManager gets the moved-aside file first and the
            // restored file second; .dat files also get the install path. Unlike the registry
            // step, a failure here is logged and rethrown, which stops the restore before _RESTORE
            // is deleted.
            try
            {
                if (Directory.Exists(String.Format(@"{0}\adatbazisok", _inputPath)))
                {
                    var dbMng = new DatabaseManager();
                    foreach (String actFileName in Directory.GetFiles(String.Format(@"{0}\adatbazisok", _inputPath), "*.sdf"))
                    {
                        var actFileInfo = new FileInfo(actFileName);
                        string srcFileName = String.Format(@"{0}_RESTORE\adatbazisok\{1}", _inputPath, actFileInfo.Name);
                        if (File.Exists(srcFileName))
                        {
                            dbMng.RagszamSzinkronizalas(srcFileName, actFileName);
                        }
                    }

                    foreach (String actFileName in Directory.GetFiles(String.Format(@"{0}\adatbazisok", _inputPath), "*.dat"))
                    {
                        var actFileInfo = new FileInfo(actFileName);
                        string srcFileName = String.Format(@"{0}_RESTORE\adatbazisok\{1}", _inputPath, actFileInfo.Name);
                        if (File.Exists(srcFileName))
                        {
                            dbMng.RagszamSzinkronizalasDAT(srcFileName, actFileName, _inputPath);
                        }
                    }
                }


            }
            catch (Exception ex)
            {
                logError("DatabaseManager commands", ex);
                throw;
            }


            // retry is decremented before each attempt, so the 59th failed attempt (retry 1) is
            // logged and rethrown after its one-second sleep. break ends the loop once the folder
            // is gone or never existed.
            var retry = 60;

            while (retry > 0)
            {
                retry--;
                try
                {
                    if (Directory.Exists(this._inputPath + "_RESTORE"))
                        Directory.Delete(this._inputPath + "_RESTORE", true);
                    break;
                }
                catch (Exception ex)
                {
                    System.Threading.Thread.Sleep(1000);
                    if (retry == 1)
                    {
                        logError("Directory Delete commands", ex);
                        throw;
                    }
                }

            }


        }




        /// <summary>
        /// Depth first: subfolders are checked before the files of this folder, and the search
        /// stops at the first locked file.
        /// </summary>
        private bool IsExisitLockedFile(String pDictonaryPath)
        {
            var diSource = new DirectoryInfo(pDictonaryPath);

            if (diSource.GetDirectories().Any(dir => this.IsExisitLockedFile(dir.FullName)))
                return true;

            return diSource.GetFiles("*.*", SearchOption.TopDirectoryOnly).Any(this.IsFileLocked);

        }


        /// <summary>
        /// A file counts as locked when it cannot be opened for reading with no sharing. Only
        /// IOException is treated as locked, so an access-denied error propagates to the caller.
        /// </summary>
        private bool IsFileLocked(FileInfo file)
        {
            FileStream stream = null;

            try
            {
                stream = file.Open(FileMode.Open, FileAccess.Read, FileShare.None);

            }
            catch (IOException)
            {
                //the file is unavailable because it is:
                //still being written to
                //or being processed by another thread
                //or does not exist (has already been processed)
                return true;
            }
            finally
            {
                if (stream != null)
                    stream.Close();
            }

            //file is not locked
            return false;
        }


        private Boolean CopyDirectory(String pSourceDir, String pTargetDir, params String[] pExclodesDirs)
        {
            var diSource = new DirectoryInfo(pSourceDir);
            var diTarget = new DirectoryInfo(pTargetDir);

            try
            {
                Boolean copy = true;

                if (pExclodesDirs != null)
                {
                    foreach (var item in pExclodesDirs)
                    {
                        if (diSource.FullName.ToLower().EndsWith(item.ToLower()))
                        {
                            copy = false;
                        }

                    }

                }
                if (copy)
                {
                    if (!Directory.Exists(pTargetDir))
                        Directory.CreateDirectory(pTargetDir);

                    if (diTarget.GetFiles().Any() || diTarget.GetDirectories().Any())
                    {
                        foreach (var file in diTarget.GetFiles())
                        {
                            file.Delete();

                        }
                        foreach (var directory in diTarget.GetDirectories())
                        {
                            directory.Delete(true);

                        }

                    }

                    // Each subfolder is created in the target even when it is empty or excluded.
                    // Recursion only happens when the subfolder has content, and for an excluded
                    // one that call copies nothing.
                    foreach (var item in diSource.GetDirectories())
                    {
                        diTarget.CreateSubdirectory(item.Name);
                        if (item.GetDirectories().Any() || item.GetFiles().Any())
                        {
                            var targetSub = String.Format(@"{0}\{1}", diTarget.FullName, item.Name);
                            if (!CopyDirectory(item.FullName, targetSub, pExclodesDirs))
                            {
                                return false;
                            }

                        }

                    }

                    foreach (FileInfo item in diSource.GetFiles("*.*", SearchOption.TopDirectoryOnly))
                    {
                        if (_worker != null) this._worker.ReportProgress(1, item);
                        var dest =
                            String.Format(@"{0}\{1}", diTarget.FullName, item.Name);
                        File.Copy(item.FullName, dest, true);
                    }
                }

            }
            catch (Exception ex)
            {
                logError("CopyDirectory ", ex);
                // The original exception goes only to the log; the thrown message is resource
                // string 14 plus the inner message, without the stack.
                throw new ApplicationException(String.Format("{0} \n\r {1}", ResxManager.Instance.GetString(14), ex.Message));
            }



            return true;
        }

        /// <summary>
        /// Overwrites any existing zip (FileMode.Create). Every folder under the source is visited
        /// once from a flat list, and only files are stored, so empty folders do not appear in the
        /// archive.
        /// </summary>
        private Boolean CompressDirectory(String pSourceDir, String pZipFileName)
        {



            var dirName = Path.GetDirectoryName(pZipFileName);

            if (!Directory.Exists(dirName))
                Directory.CreateDirectory(dirName);


            try
            {
                var diSource = new DirectoryInfo(pSourceDir);

                var dirs = new System.Collections.Generic.List<DirectoryInfo> { diSource };
                dirs.AddRange(diSource.GetDirectories("*", SearchOption.AllDirectories));


                using (var fileStream = File.Open(pZipFileName, FileMode.Create))
                using (var archive = new Telerik.Windows.Zip.ZipArchive(fileStream, ZipArchiveMode.Create, false, null))
                {
                    foreach (var item in dirs)
                    {
                        // Folders whose name matches the backup's base name and files with the
                        // backup zip's own name are skipped, both compared case-sensitively, so a
                        // backup already under the source is not packed into the new one.
                        if (!item.Name.Equals("cimiratkitolto_backup"))
                        {
                            if (item.GetDirectories().Any() || item.GetFiles().Any())
                            {
                                foreach (var file in item.GetFiles("*.*", SearchOption.TopDirectoryOnly))
                                {
                                    if (_worker != null) this._worker.ReportProgress(2, file);
                                    if (file.Name != "Cimiratkitolto_backup.zip")
                                    {
                                        // The entry name is the path after the source prefix: with
                                        // source C:\tmp and file C:\tmp\db\a.sdf the entry is
                                        // \db\a.sdf. This relies on pSourceDir being spelled
                                        // exactly like the start of FullName, with no trailing
                                        // separator.
                                        using (var entryFileStream = archive.CreateEntry(file.FullName.Substring(pSourceDir.Length)))
                                        {
                                            using (var stream = new FileStream(file.FullName, FileMode.Open, FileAccess.Read))
                                            {
                                                if (_worker != null) _worker.ReportProgress(3, entryFileStream.FullName);
                                                stream.CopyTo(entryFileStream.Open());

                                            }
                                        }
                                    }

                                }

                            }

                        }

                    }

                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(String.Format("{0} \n\r {1}", ResxManager.Instance.GetString(14), ex.Message));
            }

            return true;
        }

        /// <summary>
        /// A missing zip is not an error, and nothing is extracted. Each entry's folder is the part
        /// before its last '/', turned into a backslash path and created first; every path goes
        /// through GetExtractPath.
        /// </summary>
        private void DeCompressZipFile(String pZipFileName, String pPath, BackgroundWorker pWorker)
        {
            
            if (File.Exists(pZipFileName))
            {
                try
                {

                    using (Stream inStream = File.Open(pZipFileName, FileMode.Open))
                    using (ZipArchive archive = new ZipArchive(inStream))
                    {
                        foreach (ZipArchiveEntry entry in archive.Entries)
                        {
                            int lastPos = entry.FullName.LastIndexOf('/');
                            string subPath = string.Empty;
                            if (lastPos > 0)
                            {
                                subPath = entry.FullName.Substring(0, lastPos);
                                subPath = subPath.Replace('/', '\\');
                            }

                            string entryPath = GetExtractPath(pPath, entry.FullName);

                            if (!string.IsNullOrEmpty(subPath))
                            {
                                string subDirPath = GetExtractPath(pPath, subPath);
                                if (!Directory.Exists(subDirPath))
                                    Directory.CreateDirectory(subDirPath);
                            }

                            using (Stream entryStream = entry.Open())
                            {
                                // Zero-length entries, such as folder entries, are not written.
                                // OpenOrCreate does not truncate, which works here because Restore
                                // wipes the target folder beforehand.
                                if (entryStream.Length > 0)
                                {
                                    using (FileStream file = new FileStream(entryPath, FileMode.OpenOrCreate, FileAccess.ReadWrite))
                                    {
                                        if (_worker != null) _worker.ReportProgress(3, entry.FullName);
                                        entryStream.CopyTo(file);
                                    }
                                }
                            }

                        }
                    }
                }
                catch (ApplicationException ex)
                {
                    // Only ApplicationException, which GetExtractPath throws, is re-wrapped with
                    // resource string 14; I/O and zip errors propagate unchanged.
                    throw new ApplicationException(String.Format("{0} \n\r {1}", ResxManager.Instance.GetString(14), ex.Message));
                }
            }
        }

        /// <summary>
        /// Folder access rules exist only on Windows. Where the platform has none (Mono), null is
        /// returned and the folders keep the rights they are made with.
        /// </summary>
        private static DirectorySecurity GetAccessControl(String pPath)
        {
            try
            {
                return new DirectoryInfo(pPath).GetAccessControl();
            }
            catch (PlatformNotSupportedException)
            {
                return null;
            }
        }

        private static void SetAccessControl(DirectoryInfo pDirectory, DirectorySecurity pSecurity)
        {
            if (pSecurity != null)
                pDirectory.SetAccessControl(pSecurity);
        }

        /// <summary>
        /// Resolves the entry path and throws ApplicationException, with the relative name as
        /// message, when the path lands outside the base. The base gets exactly one trailing
        /// separator, so for base C:\tmp the path C:\tmp2\x is rejected while C:\tmp\x passes;
        /// ..\..\x resolves upward and is rejected. Case is ignored.
        /// </summary>
        private static string GetExtractPath(String pBasePath, String pRelativePath)
        {
            string baseFull = Path.GetFullPath(pBasePath).TrimEnd('\\', '/') + Path.DirectorySeparatorChar;
            string full = Path.GetFullPath(String.Format(@"{0}\{1}", pBasePath, pRelativePath));
            if (!full.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase))
                throw new ApplicationException(pRelativePath);
            return full;
        }
    }


    }
