using Newtonsoft.Json;

namespace DalvoVex.GAC
{
    public static class JsonUtility
    {
        public static string Serialize(object value)
        {
            return JsonConvert.SerializeObject(value);
        }
    }
}
