/*
 * Schema migration for the Entity Framework Core store behind Data.ProductStorageDbContext. Up
 * adds a required integer schema_version column to the user_settings table and fills existing rows
 * with 0; Down removes that column again. BuildTargetModel does not touch the database. It records
 * the whole model as it stands once this migration is applied: four entities with their columns,
 * keys, indexes and tables. EF Core uses that record as the migration's target model instead of
 * reading the live schema. Up and Down must stay mirror images so that a rollback leaves
 * user_settings as it was.
 */
using System;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Migrations;

#nullable disable

namespace Welvidex.Updater.Service.Migrations
{
    /// <summary>
    /// Ajoute la colonne de version de schéma des paramètres utilisateurs :
    /// entier non nul, valeur par défaut 0 pour les lignes existantes.
    /// </summary>
    [DbContext(typeof(Data.ProductStorageDbContext))]
    [Migration("20260521120126_AddUserSettingsSchemaVersion")]
    public class AddUserSettingsSchemaVersion : Migration
    {
        /// <summary>
        /// Runs when the database is migrated forward to this migration. Because the column is NOT
        /// NULL, the default of 0 is what lets it be added to a table that already holds rows. For
        /// example, with three existing settings rows, each row reads schema_version 0 after Up.
        /// Inserts that leave the column out at database level also get 0.
        /// </summary>
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // The name, table and INTEGER type here should agree with the column that
            // BuildTargetModel and the entity mapping declare. Otherwise the next model comparison
            // sees a difference and produces another migration.
            migrationBuilder.AddColumn<int>(
                name: "schema_version",
                table: "user_settings",
                type: "INTEGER",
                nullable: false,
                defaultValue: 0);
        }

        /// <summary>
        /// Reverses Up by dropping only this column. Any schema_version values written since Up ran
        /// are lost, while the other user_settings columns and their data are kept.
        /// </summary>
        protected override void Down(MigrationBuilder migrationBuilder)
        {
            // Must name the same column and table as Up. If it does not, rolling back would fail
            // or remove the wrong column.
            migrationBuilder.DropColumn(
                name: "schema_version",
                table: "user_settings");
        }

        /// <summary>
        /// Describes the complete model after this migration, not just the one change. Each entity
        /// block lists its properties with CLR type, column type and column name, then its key,
        /// indexes and table. Entity, property, column, index and table names come from
        /// EmbeddedStringDecoder.DecodeString calls. Where the same arguments appear twice, as
        /// 58705 does for a property and again inside HasIndex, both calls must yield the same name
        /// for the index to find its property.
        /// </summary>
        protected override void BuildTargetModel(ModelBuilder modelBuilder)
        {
#pragma warning disable 612, 618
            modelBuilder
                .HasAnnotation("ProductVersion", "10.0.7");

            // First entity: twelve properties besides Id. They comprise seven strings (six
            // required, one optional), three DateTimeOffset values stored as TEXT, and one long
            // and one int, both stored as INTEGER.
            modelBuilder.Entity(EmbeddedStringDecoder.DecodeString("", 59595), b =>
                {
                    // Every entity repeats this surrogate key: an int Id that the database
                    // generates on insert, stored in a column named id. HasKey("Id") later makes
                    // it the primary key.
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("id");

                    // A non-nullable DateTimeOffset is required without an IsRequired call,
                    // because the CLR type cannot hold null.
                    b.Property<DateTimeOffset>(EmbeddedStringDecoder.DecodeString("", 60482))
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 61209));

                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 61050))
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 59117));

                    // HasMaxLength is stored as a facet on the model while the column type stays
                    // TEXT. How strictly the 2000 limit is enforced depends on the database
                    // provider.
                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 61534))
                        .IsRequired()
                        .HasMaxLength(2000)
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 59531));

                    // This is the only string in this entity without IsRequired. Under #nullable
                    // disable a string property is optional by default, so this column accepts
                    // null.
                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 61200))
                        .HasMaxLength(1000)
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 62893));

                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 61706))
                        .IsRequired()
                        .HasMaxLength(100)
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 61923));

                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 60780))
                        .IsRequired()
                        .HasMaxLength(1000)
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 57728));

                    b.Property<long>(EmbeddedStringDecoder.DecodeString("", 60025))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 63668));

                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 58705))
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 58209));

                    // The nullable DateTimeOffset? makes this the one optional date column in the
                    // entity, unlike the two required ones around it.
                    b.Property<DateTimeOffset?>(EmbeddedStringDecoder.DecodeString("", 58466))
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 58040));

                    b.Property<int>(EmbeddedStringDecoder.DecodeString("", 62351))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 57495));

                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 57466))
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 57431));

                    b.Property<DateTimeOffset>(EmbeddedStringDecoder.DecodeString("", 58777))
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 58611));

                    // Declares Id as the primary key. The index and table calls that follow depend
                    // on the properties declared above it.
                    b.HasKey("Id");

                    // Unique composite index over two required string properties. Two rows holding
                    // (x, y) and (x, z) are both allowed, but a second (x, y) is rejected by the
                    // database.
                    b.HasIndex(EmbeddedStringDecoder.DecodeString("", 58705), EmbeddedStringDecoder.DecodeString("", 61050))
                        .IsUnique()
                        .HasDatabaseName(EmbeddedStringDecoder.DecodeString("", 59600));

                    // Passing null as the schema puts the table in the provider's default schema.
                    b.ToTable(EmbeddedStringDecoder.DecodeString("", 59644), (string)null);
                });

            // Second entity: ten properties besides Id. They include a bool, two optional
            // DateTimeOffset? values, one required DateTimeOffset, one int and five required
            // strings.
            modelBuilder.Entity(EmbeddedStringDecoder.DecodeString("", 62853), b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("id");

                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 59735))
                        .IsRequired()
                        .HasMaxLength(64)
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 63142));

                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 62472))
                        .IsRequired()
                        .HasMaxLength(1000)
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 63326));

                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 58091))
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 60484));

                    // A bool stored in an INTEGER column; EF Core's default conversion writes it
                    // as 0 or 1.
                    b.Property<bool>(EmbeddedStringDecoder.DecodeString("", 62198))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 62649));

                    // This and the next property are nullable, so their columns accept null,
                    // unlike the required DateTimeOffset further down.
                    b.Property<DateTimeOffset?>(EmbeddedStringDecoder.DecodeString("", 57546))
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 63445));

                    b.Property<DateTimeOffset?>(EmbeddedStringDecoder.DecodeString("", 60401))
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 62643));

                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 58758))
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 59307));

                    b.Property<DateTimeOffset>(EmbeddedStringDecoder.DecodeString("", 57478))
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 62272));

                    b.Property<int>(EmbeddedStringDecoder.DecodeString("", 62320))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 63017));

                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 63611))
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 59796));

                    b.HasKey("Id");

                    // Follows the same pattern as the first entity's index: a unique pair, here a
                    // 255-length required string with a required string of unbounded length.
                    b.HasIndex(EmbeddedStringDecoder.DecodeString("", 58758), EmbeddedStringDecoder.DecodeString("", 63611))
                        .IsUnique()
                        .HasDatabaseName(EmbeddedStringDecoder.DecodeString("", 60956));

                    b.ToTable(EmbeddedStringDecoder.DecodeString("", 58066), (string)null);
                });

            // Third entity: six properties besides Id, namely three required strings, a required
            // and an optional DateTimeOffset, and an int.
            modelBuilder.Entity(EmbeddedStringDecoder.DecodeString("", 59652), b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("id");

                    b.Property<DateTimeOffset>(EmbeddedStringDecoder.DecodeString("", 58792))
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 62299));

                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 59124))
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 58704));

                    b.Property<DateTimeOffset?>(EmbeddedStringDecoder.DecodeString("", 59775))
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 61703));

                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 58385))
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 60477));

                    b.Property<int>(EmbeddedStringDecoder.DecodeString("", 58289))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 57544));

                    b.Property<string>(EmbeddedStringDecoder.DecodeString("", 59389))
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 62331));

                    b.HasKey("Id");

                    // Non-unique single-column index, so duplicate values are allowed. Its
                    // property is also the leading column of the composite index below.
                    b.HasIndex(EmbeddedStringDecoder.DecodeString("", 58385))
                        .HasDatabaseName(EmbeddedStringDecoder.DecodeString("", 58769));

                    // Column order matters for this composite index. Filters on its first
                    // property, or on the first two together, can use it, while a filter on the
                    // third alone cannot.
                    b.HasIndex(EmbeddedStringDecoder.DecodeString("", 58385), EmbeddedStringDecoder.DecodeString("", 59124), EmbeddedStringDecoder.DecodeString("", 59389))
                        .HasDatabaseName(EmbeddedStringDecoder.DecodeString("", 61615));

                    b.ToTable(EmbeddedStringDecoder.DecodeString("", 57493), (string)null);
                });

            // Fourth entity: ten properties besides Id, nine int and one long?, with no index
            // other than the primary key.
            modelBuilder.Entity(EmbeddedStringDecoder.DecodeString("", 60403), b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("id");

                    b.Property<int>(EmbeddedStringDecoder.DecodeString("", 59028))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 58334));

                    b.Property<int>(EmbeddedStringDecoder.DecodeString("", 60877))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 59580));

                    b.Property<int>(EmbeddedStringDecoder.DecodeString("", 58983))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 59749));

                    b.Property<int>(EmbeddedStringDecoder.DecodeString("", 63459))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 63572));

                    // The only nullable numeric property in the model. Its column accepts null,
                    // while the int columns around it are required because int cannot hold null.
                    b.Property<long?>(EmbeddedStringDecoder.DecodeString("", 60046))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 58581));

                    b.Property<int>(EmbeddedStringDecoder.DecodeString("", 57348))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 57587));

                    b.Property<int>(EmbeddedStringDecoder.DecodeString("", 61114))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 61539));

                    b.Property<int>(EmbeddedStringDecoder.DecodeString("", 63536))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 59015));

                    b.Property<int>(EmbeddedStringDecoder.DecodeString("", 59810))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 63697));

                    b.Property<int>(EmbeddedStringDecoder.DecodeString("", 58081))
                        .HasColumnType("INTEGER")
                        .HasColumnName(EmbeddedStringDecoder.DecodeString("", 58915));

                    // Every entity ends with the same HasKey("Id"), so the generated id column is
                    // the primary key throughout the model.
                    b.HasKey("Id");

                    b.ToTable(EmbeddedStringDecoder.DecodeString("", 58551), (string)null);
                });
#pragma warning restore 612, 618
        }
    }
}
