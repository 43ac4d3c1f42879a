/*
 * Keeps pending tasks for a file in a sidecar file named after it with a .uft extension. Load,
 * Append and Remove only build lists in memory, and nothing reaches disk until Save. Execute runs
 * the stored tasks newest first and saves after each success.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

namespace SELVOLIO.SA.Core
{
	/// <summary>
	/// 处理未完成操作(专用于归档数据导出文件)
	/// </summary>
	internal class UnfinishedFileTasks_TEST
	{
		#region 业务

		/// <summary>
		/// The stored tasks come first, then the new ones; pass the result to Save to keep it.
		/// </summary>
		public static List<IUnfinishedFileTask> Append(string file, List<IUnfinishedFileTask> tasks)
		{
			List<IUnfinishedFileTask> list = Load(file);

			if (tasks != null && tasks.Count > 0)
			{
				//保留添加顺序
				list.AddRange(tasks);
			}

			return list;
		}

		public static void Delete(string file)
		{
			Util.DeleteFile(GetUFTFile(file));
		}

		public static void Execute(string file)
		{
			List<IUnfinishedFileTask> list = Load(file);
			IUnfinishedFileTask task = null;

			if (list != null && list.Count > 0)
			{
				//调用顺序：后进先出
				for (int i = list.Count - 1; i >= 0; i--)
				{
					task = list[i];
					if (task.Execute())
					{
						//调用成功再删除
						list.Remove(task);
						//及时持久化，保证中途异常不影响剩余任务执行
						Save(file, list);
					}
				}
			}
		}

		public static List<IUnfinishedFileTask> Load(string file)
		{
			List<IUnfinishedFileTask> list = null;
			string uftFile = GetUFTFile(file);

			if (File.Exists(uftFile))
			{
				list = SerializerHelper.Deserialize<List<IUnfinishedFileTask>>(uftFile, string.Empty, false);
			}

			// A missing sidecar or a null result gives an empty list.
			return list ?? new List<IUnfinishedFileTask>();
		}

		public static List<IUnfinishedFileTask> Remove(string file, IUnfinishedFileTask task)
		{
			return Remove(Load(file), new List<IUnfinishedFileTask> { task });
		}

		public static List<IUnfinishedFileTask> Remove(string file, List<IUnfinishedFileTask> tasks)
		{
			return Remove(Load(file), tasks);
		}

		public static List<IUnfinishedFileTask> Remove(List<IUnfinishedFileTask> source, List<IUnfinishedFileTask> tasks)
		{
			List<IUnfinishedFileTask> list = source ?? new List<IUnfinishedFileTask>();
			IUnfinishedFileTask sameTask = null;

			if (tasks != null && tasks.Count > 0)
			{
				foreach (var task in tasks)
				{
					//不要靠实现的IEqualityComparer判断相同任务；
					//1.Remove方法是先获取到原有任务后才能删除原有任务，已经用不到相同任务的比较；
					//2.防止侵入式设计，可能导致频繁修改接口方法的实现类。
					if (!string.IsNullOrEmpty(task.ID))
					{
						sameTask = list.FirstOrDefault(n => n.ID == task.ID);
						if (sameTask != null)
						{
							list.Remove(sameTask);
						}
					}
				}
			}

			return list;
		}

		/// <summary>
		/// Returns false only for a null or empty name; a null list is written as empty.
		/// </summary>
		public static bool Save(string file, List<IUnfinishedFileTask> tasks)
		{
			bool bln = false;
			string uftFile = GetUFTFile(file);

			if (!string.IsNullOrEmpty(uftFile))
			{
				SerializerHelper.Serialize(tasks ?? new List<IUnfinishedFileTask>(), uftFile, "");
				bln = true;
			}

			return bln;
		}

		#endregion

		#region 工具方法

		public static readonly string UFT_EXTENSION = ".uft";

		/// <summary>
		/// For example, data.csv becomes data.csv.uft, while a name already ending in .uft, in any
		/// case, is kept.
		/// </summary>
		private static string GetUFTFile(string file)
		{
			return string.IsNullOrEmpty(file) || file.EndsWith(UFT_EXTENSION, StringComparison.OrdinalIgnoreCase) ? file ?? "" : file + UFT_EXTENSION;
		}

		private static string GetOriginalFile(string file)
		{
			return string.IsNullOrEmpty(file) || !file.EndsWith(UFT_EXTENSION, StringComparison.OrdinalIgnoreCase) ? file ?? "" : Util.RemoveExtension(file);
		}

		#endregion

		#region 备用范例

		private string _currentFile = "";
		private List<IUnfinishedFileTask> _tasks = null;

		#endregion
	}
}
