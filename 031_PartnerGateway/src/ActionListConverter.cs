/*
 * Write-only Json.NET converter for lists of CdcObjects.Action. When it serializes a list, it
 * drops every entry whose Perform is ACTION_IGNORE. Reading JSON back through it is not supported.
 */
using Newtonsoft.Json;
using PartnerGateway.CdcObjects;
using System;
using System.Collections.Generic;
using System.Linq;

namespace PartnerGateway
{
    public class ActionListConverter : JsonConverter
    {
        public override bool CanRead
        {
            get { return false; }
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            List<CdcObjects.Action> actions = value as List<CdcObjects.Action>;
            // Only the serialized output is filtered. The list itself still holds its ignored
            // actions.
            serializer.Serialize(writer, actions.Where(a => CdcEnums.Action.ACTION_IGNORE != a.Perform));
        }
        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            throw new NotSupportedException();
        }
        public override bool CanConvert(Type objectType)
        {
            return typeof(List<CdcObjects.Action>).IsAssignableFrom(objectType);
        }
    }
}
