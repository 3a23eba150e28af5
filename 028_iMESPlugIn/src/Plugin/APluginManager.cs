/*
 * Keeps the plugin registrations (IoCControl) for one plugin folder and persists them as JSON in
 * that folder, with a subclass supplying the folder and the file name. The constructor loads the
 * saved list. A rebuild reloads that list, scans every .dll in the folder for non-abstract types
 * that implement the interface given to the constructor, and updates or adds one entry per
 * PlugInPoint value. It then writes back only the entries marked as maintained. A lookup by
 * identification uses the in-memory list and triggers a rebuild only when nothing matches, and
 * GetPluginHandler wraps the matches for execution.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using iMESPlugIn.Utility;
using iMESCIO.PIO.Plugin;
using System.Data;

namespace iMESPlugIn.Plugin
{
    public abstract class APluginManager
    {
        #region 參數區
        /// <summary>
        /// Both paths are read from the base constructor before a subclass constructor body runs,
        /// so overrides must not depend on subclass instance fields.
        /// </summary>
        abstract public string IocDefinitionFile { get; }
        abstract public string AssemblyPath { get; }

        private Type InterfaceType { get; set; }
        private List<IoCControl> IoCInfo = new List<IoCControl>();
        #endregion

        #region 額外方法
        public APluginManager(Type paramInterfaceType)
        {
            InterfaceType = paramInterfaceType;
            IoCInfo = GetControllingList();
        }

        public void BuildPluginControllingList()
        {
            IoCInfo = GetControllingList();

            //補上檔案路徑
            SetAssemblyInfo(IoCInfo);

            //儲存組態設定
            SaveIoCConfigInfo();
        }
        #endregion

        #region 私有方法

        /// <summary>
        /// 儲存 Ioc設定檔
        /// 僅儲存有被標定要保存的設定
        /// </summary>
        private void SaveIoCConfigInfo()
        {
            string FilePath = AssemblyPath + @"./" + IocDefinitionFile;
            // Entries were reset to false when loaded, so a registration whose class was not found
            // in any scanned DLL is dropped from the saved file.
            List<IoCControl> SaveInfo = IoCInfo.Where(x => x.IsMaintain).ToList();
            string SaveJsonString = Newtonsoft.Json.JsonConvert.SerializeObject(SaveInfo);

            FileUtility.GetInstance().WriteFile(FilePath, SaveJsonString);
        }

        private List<IoCControl> GetControllingList()
        {
            string FilePath = AssemblyPath + @"./" + IocDefinitionFile;
            List<IoCControl> ControlList = new List<IoCControl>();

            if (File.Exists(FilePath))
            {
                ControlList = JsonConvert.DeserializeObject<List<IoCControl>>(FileUtility.GetInstance().ReadFile(FilePath));

                //預設先將Maintain資料列為false，後續逐步刪掉有Assembly存在的類別
                ControlList.ForEach(x => x.IsMaintain = false);
            }

            return ControlList;
        }

        private void SetAssemblyInfo(List<IoCControl> paramIoCControls)
        {
            // A missing folder leaves every loaded entry unmarked, so the save that follows writes
            // an empty list.
            if (!Directory.Exists(AssemblyPath))
            {
                return;
            }

            DirectoryInfo di = new DirectoryInfo(AssemblyPath);
            
            foreach (FileInfo fi in di.GetFiles())
            {
                if (fi.Extension.ToUpper() != ".DLL")
                {
                    continue;
                }

                MaintainIocControlInfo(fi, paramIoCControls);
            }
        }

        private void MaintainIocControlInfo(FileInfo paramAssemblyFile, List<IoCControl> paramIoCInfo)
        {
            Assembly myDll = null;
            List<Type> TypeList = null;
            string InterfaceName = InterfaceType.Name;

            try
            {
                myDll = Assembly.LoadFile(paramAssemblyFile.FullName);
            }
            catch (BadImageFormatException)
            {
                return;
            }
            // Matches interfaces by simple name only, so an interface with the same name from
            // another namespace also matches. Types in the DLL that cannot be loaded are skipped.
            Type[] AllTypes;
            try
            {
                AllTypes = myDll.GetTypes();
            }
            catch (ReflectionTypeLoadException ex)
            {
                AllTypes = ex.Types.Where(t => t != null).ToArray();
            }
            TypeList = AllTypes.Where(x => !x.IsAbstract && x.GetInterfaces().Select(i => i.Name).ToArray().Contains(InterfaceName)).ToList();
            if (TypeList == null) return;

            //取得所有類別，展開比對
            TypeList.ForEach(Item =>
            {
                // Each matching type needs a public PlugInPoint property and a public
                // parameterless constructor; an instance is created only to read that property,
                // whose value becomes the identification.
                object Identification = Item.GetProperty("PlugInPoint").GetValue(Activator.CreateInstance(Item), null);
                // Matching ignores case; if the list holds duplicate identifications, only the
                // first one is updated.
                IoCControl NowIocInfo = paramIoCInfo.Where(x => x.Identification.ToUpper() == Identification.ToString().ToUpper()).FirstOrDefault();

                if (NowIocInfo != null)
                {
                    // The entry is replaced only when its stored time is not later than this
                    // file's last access time. Among several DLLs that provide the same
                    // identification, the most recently accessed one therefore ends up registered.
                    // A null stored time compares false under lifted comparison, which leaves that
                    // entry unchanged.
                    if (NowIocInfo.LastAccessTime <= paramAssemblyFile.LastAccessTime)
                    {
                        NowIocInfo.LastAccessTime = paramAssemblyFile.LastAccessTime;
                        NowIocInfo.Assembly = paramAssemblyFile.Name;
                        NowIocInfo.Class = Item.FullName;
                        NowIocInfo.AssemblyPath = paramAssemblyFile.FullName;
                        NowIocInfo.IsMaintain = true;
                    }
                }
                else
                {
                    paramIoCInfo.Add(new IoCControl()
                    {
                        Identification = Identification.ToString(),
                        LastAccessTime = paramAssemblyFile.LastAccessTime,
                        Assembly = paramAssemblyFile.Name,
                        Class = Item.FullName,
                        AssemblyPath = paramAssemblyFile.FullName,
                        IsMaintain = true
                    });
                }
            });
        }

        public List<IoCControl> GetIoCInfoByIdentification(string paramIdentification)
        {
            // This is an exact, case-sensitive match, unlike the case-insensitive matching used
            // while scanning.
            List<IoCControl> IoCListByIdentification = IoCInfo.Where(x => x.Identification == paramIdentification).ToList();

            if (IoCListByIdentification == null ||
                IoCListByIdentification.Count < 1)
            {
                // A miss rebuilds the list from disk, saves it and replaces the shared list, so a
                // DLL newly placed in the folder is picked up on the first lookup of its
                // identification.
                BuildPluginControllingList();

                // Only this path sorts newest first, and ExecutePlugin runs the first entry.
                IoCListByIdentification = IoCInfo.Where(x => x.Identification == paramIdentification)
                                                 .OrderByDescending(x => x.LastAccessTime)
                                                 .Select(x => x).ToList();
            }

            return IoCListByIdentification;
        }

        public IPluginHandler GetPluginHandler(string paramIdentification)
        {
            PluginHandler PluginHandler = new PluginHandler();
            PluginHandler.Identification = paramIdentification;
            PluginHandler.IoCInfo = GetIoCInfoByIdentification(paramIdentification);

            return PluginHandler;
        }
        #endregion
    }
}
