/*
 * Installs and removes templates in a repository's folder tree. Register accepts a bare .apx file,
 * or a .dbe package that is unzipped into a temporary folder and must contain exactly one .apx.
 * The private helper reads the category from the .apx, then reuses the matching category folder or
 * creates a new one under the repository's source path. It makes a folder named after the template
 * and copies the .apx into it; packages also bring support files and skins. Failures surface as
 * TemplateRegistrationException. Unregister deletes a template folder and any category folder left
 * without subfolders, and it reports failure by returning false.
 */
using System;
using System.IO;
using System.Xml.XPath;


namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.Utility
{
    class TemplateRegistrar
    {
        /// <summary>
        /// Register a template
        /// if file extension == apx a new template
        /// if file extension == dbe a zipped template package
        /// </summary>
        public static bool Register(string fileName, TemplatesRepository repository)
        {
            bool ret = false;

            try
            {
                // Upper-casing makes ".apx" and ".Apx" match alike; any other extension takes
                // neither branch, and Register returns false without throwing.
                string extension = Path.GetExtension(fileName).ToUpper();

                if (extension == ".APX")
                {
                    pRegisterApxAndSupportFiles(fileName, repository, false);

                    ret = true;
                }
                else if (extension == ".DBE")
                {
                    //Unzip
                    string tempFolder = FXEnvironment.CreateTempFolder(FXEnvironment.eSpecialFolder.eXpressLocalApplicationData);

                    if (tempFolder != null && tempFolder != string.Empty)
                    {
                        UnPakager.Unzip(fileName, tempFolder);

                        string[] apxFiles = Directory.GetFiles(tempFolder, "*.apx");

                        // Directory.GetFiles searches only the top level of the unzipped folder;
                        // zero or several .apx files reject the package.
                        if (apxFiles != null && apxFiles.Length == 1)
                        {
                            // Passing true copies the support files and skins too; a bare .apx
                            // (the branch above) copies only itself.
                            pRegisterApxAndSupportFiles(apxFiles[0], repository, true);

                            //Clean temp folder
                            Directory.Delete(tempFolder, true);

                            ret = true;
                        }
                        else
                        {
                            Directory.Delete(tempFolder, true);

                            ret = false;

                            throw new TemplateRegistrationException(TemplateRegistrationException.eTemplateRegistrationExceptionCode.InvalidPackage, "The package does not contain a valid template file (.apx)");
                        }
                    }
                    else
                    {
                        throw new TemplateRegistrationException(TemplateRegistrationException.eTemplateRegistrationExceptionCode.System, "System cannot create temporary folder: " + tempFolder);
                    }

                }
            }
            catch (TemplateRegistrationException trEx)
            {
                // Registration exceptions pass through unchanged; any other exception, such as an
                // IO or XML parse error, becomes a System-coded one carrying the original message.
                throw trEx;
            }
            catch (Exception ex)
            {
                throw new TemplateRegistrationException(TemplateRegistrationException.eTemplateRegistrationExceptionCode.System, ex.Message);
            }

            return ret;
        }

        /// <summary>
        /// Unregister a template
        /// </summary>
        /// <returns></returns>
        public static bool Unregister(TemplateInfo ti)
        {
            bool ret = false;

            try
            {
                // Deletes the whole template folder; any exception here or in the scan below is
                // swallowed, and the method returns false.
                Directory.Delete(ti.TemplatePath, true);

                //If a category folder is empty, delete it
                TemplatesRepository rep = TemplatesRepository.GetInstance();

                // Uses the singleton repository, not a passed-in one. A category folder is removed
                // only when it has no subdirectories left. If it still holds files, the
                // non-recursive delete throws, and false is returned even though the template
                // folder is already gone.
                for (int i = 0; i < rep.Categories.Count; i++)
                {
                    TemplateCategory tc = rep.Categories[i];

                    if (tc.Templates.Contains(ti))
                    {
                        string[] directories = Directory.GetDirectories(tc.Path);

                        if (directories != null && directories.Length == 0)
                        {
                            Directory.Delete(tc.Path);
                        }
                    }
                }

                ret = true;
            }
            catch
            {
            }


            return ret;

        }


        #region PRIVATE
        private static void pRegisterApxAndSupportFiles(string fileName, TemplatesRepository repository, bool allFiles)
        {
            string templateFilesPath = Path.GetDirectoryName(fileName);
            string templateName = Path.GetFileNameWithoutExtension(fileName);
            string apxFileName = Path.GetFileName(fileName);


            //Get template category
            XPathDocument doc = new XPathDocument(fileName);
            XPathNavigator nav = doc.CreateNavigator();

            // The path is relative to the document root, so it reads the first Group element under
            // a root Configuration element.
            nav = nav.SelectSingleNode("Configuration/Group");

            string templateCategory = "Unknown";

            if (nav != null)
            {
                templateCategory = nav.Value;

                // A missing Group node, an empty value, or "None" all file the template under
                // "Unknown".
                if (templateCategory == string.Empty || templateCategory == "None")
                    templateCategory = "Unknown";
            }

            //Check if category exist
            TemplateCategory tcExist = repository.Categories.Find(tc => tc.Name == templateCategory);

            string categoryPath;

            if (tcExist != null)
            {
                categoryPath = tcExist.Path;
            }
            else
            {
                // For example, the category "Motors" with no existing match gives a new folder
                // SourcePath\cat_Motors.
                categoryPath = Path.Combine(repository.SourcePath, "cat_" + templateCategory);

                // A category text containing ".." segments can resolve outside SourcePath, so the
                // full path is checked before anything is created.
                if (!pIsInsideFolder(categoryPath, repository.SourcePath))
                {
                    throw new TemplateRegistrationException(TemplateRegistrationException.eTemplateRegistrationExceptionCode.InvalidPackage, "The template category is not valid: " + templateCategory);
                }

                Directory.CreateDirectory(categoryPath);
            }

            //Create template package directory and copy all selected files
            string templatePath = Path.Combine(categoryPath, templateName);
            // CreateDirectory does nothing if the folder already exists, so an earlier install
            // under the same name reaches the duplicate check below.
            Directory.CreateDirectory(templatePath);

            string apxInnerPath = Path.Combine(templatePath, apxFileName);

            //Check if a file with the same name is processed
            if (File.Exists(apxInnerPath))
            {
                // Duplicates are detected by the .apx file name inside the template folder, and
                // that folder has already been created by this point.
                throw new TemplateRegistrationException(TemplateRegistrationException.eTemplateRegistrationExceptionCode.ExistingTemplate, "The selected template already exists.");
            }

            File.Copy(fileName, apxInnerPath);

            if (allFiles)
            {
                // Each support file is optional; only the ones present next to the .apx are
                // copied.
                pAddSupportFile(templateFilesPath, templatePath, templateName + ".ico");
                pAddSupportFile(templateFilesPath, templatePath, templateName + ".doc");
                pAddSupportFile(templateFilesPath, templatePath, templateName + ".bmp");
                pAddSupportFile(templateFilesPath, templatePath, templateName + ".png");
                pAddSupportFile(templateFilesPath, templatePath, templateName + ".gif");
                pAddSupportFile(templateFilesPath, templatePath, templateName + ".pdf");
                
                //Add manifest file
                string manifestFile = "manifest.mf";

                //Add skins
                string skinPath = Path.Combine(templateFilesPath, "Skin");
                // Skins are read from "Skin" in the package but written under "Skins" in the
                // template folder.
                if (Directory.Exists(skinPath))
                {
                    string[] skcFiles = Directory.GetFiles(skinPath, "*.skc");

                    // Directory.GetFiles returns an empty array, not null, so the Skins folder is
                    // created even when the package has no .skc files.
                    if (skcFiles != null)
                    {
                        string templateSkinPath = Path.Combine(templatePath, "Skins");
                        Directory.CreateDirectory(templateSkinPath);

                        foreach (string skinFile in skcFiles)
                        {
                            string skinName = Path.GetFileNameWithoutExtension(skinFile);
                            string skcFileName = Path.GetFileName(skinFile);

                            // Each skin gets its own folder, named after its .skc file, which
                            // holds that skin's .skc, its .ico and a copy of manifest.mf.
                            string t = Path.Combine(templateSkinPath, skinName);

                            Directory.CreateDirectory(t);

                            pAddSupportFile(skinPath, t, skinName + ".skc");
                            pAddSupportFile(skinPath, t, skinName + ".ico");
                            //In order to avoid missing file error in command Dag.GetSkinFiles, we need to add file in all skins folder, not only in "Skins"
                            pAddSupportFile(templateFilesPath, t, manifestFile);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// An empty base means the current directory. The base always gets one trailing separator,
        /// so "C:\repo" matches "C:\repo\cat_x" but not "C:\repo2\x". The comparison ignores case.
        /// </summary>
        private static bool pIsInsideFolder(string path, string baseFolder)
        {
            string baseFull = string.IsNullOrEmpty(baseFolder) ? Directory.GetCurrentDirectory() : Path.GetFullPath(baseFolder);
            baseFull = baseFull.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            string fullPath = Path.GetFullPath(path);

            return fullPath.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Copies only when the source exists; File.Copy does not overwrite, so an existing
        /// destination file throws IOException.
        /// </summary>
        private static void pAddSupportFile(string sourcePath, string destinationPath, string fileName)
        {
            string t = Path.Combine(sourcePath, fileName);
            string s = Path.Combine(destinationPath, fileName);

            if (File.Exists(t))
            {
                File.Copy(t, s);
            }
        }
        #endregion
    }
}
