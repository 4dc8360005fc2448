/*
 * Builds an Entity Framework connection string with model metadata and a VFP provider, for
 * LOGicEntities.
 */
using System;

namespace LOGicModel
{
    public static class GetConnectionString
    {
        public static String DataSource(string path)
        {
            // The path goes inside the quoted data source value as given.
            return $@"metadata=res://*/LOGicModel.csdl|res://*/LOGicModel.ssdl|res://*/LOGicModel.msl;provider=VfpEntityFrameworkProvider2;provider connection string=""data source={path}""";
        }
    }
}
