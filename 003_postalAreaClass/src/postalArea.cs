/*
 * Each read of areaName reloads data/postalGuideArea.xml, resolved one directory above the current
 * web request, and returns its 都道府県 elements.
 */
using System.Xml;

namespace postalAreaClass{
	public class  postalArea{
		private XmlDocument areaDoc;
		private string filePath;
		
		//コンストラクタ
		public postalArea(){
		}
		public XmlNodeList areaName
		{
			get{
				//WEBサーバのルートからの相対パスの取得
				filePath = System.Web.HttpContext.Current.Server.MapPath("../");
				
				//ファイルを取得してXMLドキュメントに読み込む
				areaDoc = new XmlDocument();
				areaDoc.Load(filePath + "data/postalGuideArea.xml");
				
				// The // prefix matches 都道府県 elements at any depth.
				return areaDoc.SelectNodes("//都道府県");

			}

		}
		
	}
}
