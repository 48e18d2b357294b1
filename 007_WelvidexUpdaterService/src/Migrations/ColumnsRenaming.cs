/*
 * Moves the product storage schema from PascalCase names to snake_case names without touching
 * stored rows. Up drops the four primary keys and renames the tables Versions, UpdateHistory,
 * Schedulers and Assemblies to their Product-prefixed names. It then renames every mapped column
 * and index to lower case with underscores, and re-adds each primary key on the new id column
 * under a name built from the new table name. Down runs the same kinds of steps in the same order
 * with each name pair swapped, so running Up and then Down brings back the earlier names.
 * BuildTargetModel describes the entities as they stand after Up, including the column each
 * property maps to.
 */
using System;
using Welvidex.Updater.Service.Data;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Migrations;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;

#nullable disable

namespace Welvidex.Updater.Service.Migrations
{
    /// <summary>
    /// Binds this migration to ProductStorageDbContext, so the migration tooling applies it only to
    /// that context's database. The migration id places it among the context's other migrations and
    /// is the key written to the migrations history table once it has run.
    /// </summary>
    [DbContext(typeof(ProductStorageDbContext))]
    [Migration("20260218093132_ColumnsRenaming")]
    /// <inheritdoc />
    public class ColumnsRenaming : Migration
    {
        /// <inheritdoc />
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // The primary keys are dropped first because their constraint names carry the old
            // table names, such as PK_Versions. They are re-added at the end under new names and
            // on the lower-case id column, which exists only after the column renames below.
            migrationBuilder.DropPrimaryKey(
                name: "PK_Versions",
                table: "Versions");

            // Same as above for UpdateHistory; the key returns at the end as PK_ProductUpdates on
            // id.
            migrationBuilder.DropPrimaryKey(
                name: "PK_UpdateHistory",
                table: "UpdateHistory");

            migrationBuilder.DropPrimaryKey(
                name: "PK_Schedulers",
                table: "Schedulers");

            migrationBuilder.DropPrimaryKey(
                name: "PK_Assemblies",
                table: "Assemblies");

            // Tables are renamed before any column because each RenameColumn and RenameIndex that
            // follows refers to its table by the new Product-prefixed name. Run earlier, those
            // calls would point at a table that does not exist yet. Versions becomes
            // ProductVersions, which matches the ToTable call in the target model.
            migrationBuilder.RenameTable(
                name: "Versions",
                newName: "ProductVersions");

            migrationBuilder.RenameTable(
                name: "UpdateHistory",
                newName: "ProductUpdates");

            migrationBuilder.RenameTable(
                name: "Schedulers",
                newName: "ProductSchedulers");

            migrationBuilder.RenameTable(
                name: "Assemblies",
                newName: "ProductAssemblies");

            // Each property of the versions entity reaches its lower-case column through
            // HasColumnName in the target model. For example, the ServicePack property is read
            // from column ServicePack of Versions before Up, and from service_pack of
            // ProductVersions after it.
            migrationBuilder.RenameColumn(
                name: "Id",
                table: "ProductVersions",
                newName: "id");

            migrationBuilder.RenameColumn(
                name: "Major",
                table: "ProductVersions",
                newName: "major");

            migrationBuilder.RenameColumn(
                name: "Minor",
                table: "ProductVersions",
                newName: "minor");

            migrationBuilder.RenameColumn(
                name: "Build",
                table: "ProductVersions",
                newName: "build");

            migrationBuilder.RenameColumn(
                name: "Revision",
                table: "ProductVersions",
                newName: "revision");

            // FileSize is the only nullable column of this table in the target model (long?).
            // Renaming it to file_size leaves stored nulls in place, since only the name changes.
            migrationBuilder.RenameColumn(
                name: "FileSize",
                table: "ProductVersions",
                newName: "file_size");

            migrationBuilder.RenameColumn(
                name: "Year",
                table: "ProductVersions",
                newName: "year");

            migrationBuilder.RenameColumn(
                name: "Release",
                table: "ProductVersions",
                newName: "release");

            migrationBuilder.RenameColumn(
                name: "ServicePack",
                table: "ProductVersions",
                newName: "service_pack");

            migrationBuilder.RenameColumn(
                name: "Hotfix",
                table: "ProductVersions",
                newName: "hotfix");

            // The ProductUpdates columns come next. After this block, created_at and updated_at
            // are spelled the same way as on ProductAssemblies.
            migrationBuilder.RenameColumn(
                name: "Id",
                table: "ProductUpdates",
                newName: "id");

            migrationBuilder.RenameColumn(
                name: "CreatedAt",
                table: "ProductUpdates",
                newName: "created_at");

            migrationBuilder.RenameColumn(
                name: "FromVersion",
                table: "ProductUpdates",
                newName: "from_version");

            migrationBuilder.RenameColumn(
                name: "UpdatedAt",
                table: "ProductUpdates",
                newName: "updated_at");

            migrationBuilder.RenameColumn(
                name: "ProductKey",
                table: "ProductUpdates",
                newName: "product_key");

            migrationBuilder.RenameColumn(
                name: "ToVersion",
                table: "ProductUpdates",
                newName: "to_version");

            migrationBuilder.RenameColumn(
                name: "VersionId",
                table: "ProductUpdates",
                newName: "version_id");

            // Index renames follow the column renames. Each new name is IX, then the new table
            // name, then the new column names. These names must equal the HasDatabaseName values
            // in BuildTargetModel so that the model and the database agree.
            migrationBuilder.RenameIndex(
                name: "IX_UpdateHistory_ProductKey",
                table: "ProductUpdates",
                newName: "IX_ProductUpdates_product_key");

            // The composite index keeps its definition and its column list; only its name changes,
            // so queries that used it before Up can still use it.
            migrationBuilder.RenameIndex(
                name: "IX_UpdateHistory_ProductKey_FromVersion_ToVersion",
                table: "ProductUpdates",
                newName: "IX_ProductUpdates_product_key_from_version_to_version");

            // The order of renames within one table has no effect, because each call renames one
            // distinct column.
            migrationBuilder.RenameColumn(
                name: "Channel",
                table: "ProductSchedulers",
                newName: "channel");

            migrationBuilder.RenameColumn(
                name: "Id",
                table: "ProductSchedulers",
                newName: "id");

            migrationBuilder.RenameColumn(
                name: "DownloadUrl",
                table: "ProductSchedulers",
                newName: "download_url");

            migrationBuilder.RenameColumn(
                name: "IntervalMinutes",
                table: "ProductSchedulers",
                newName: "interval_minutes");

            // is_enabled holds a bool in an INTEGER column in the target model, so existing values
            // are kept as they are.
            migrationBuilder.RenameColumn(
                name: "IsEnabled",
                table: "ProductSchedulers",
                newName: "is_enabled");

            migrationBuilder.RenameColumn(
                name: "LastRunAt",
                table: "ProductSchedulers",
                newName: "last_run_at");

            migrationBuilder.RenameColumn(
                name: "NextRunAt",
                table: "ProductSchedulers",
                newName: "next_run_at");

            migrationBuilder.RenameColumn(
                name: "ProductCode",
                table: "ProductSchedulers",
                newName: "product_code");

            migrationBuilder.RenameColumn(
                name: "ProductName",
                table: "ProductSchedulers",
                newName: "product_name");

            migrationBuilder.RenameColumn(
                name: "ProductVersion",
                table: "ProductSchedulers",
                newName: "product_version");

            migrationBuilder.RenameColumn(
                name: "StartTime",
                table: "ProductSchedulers",
                newName: "start_time");

            // The unique index on product_code and channel is renamed, not rebuilt. The rule that
            // a product code appears at most once per channel therefore carries over to
            // ProductSchedulers.
            migrationBuilder.RenameIndex(
                name: "IX_Schedulers_ProductCode_Channel",
                table: "ProductSchedulers",
                newName: "IX_ProductSchedulers_product_code_channel");

            migrationBuilder.RenameColumn(
                name: "Description",
                table: "ProductAssemblies",
                newName: "description");

            migrationBuilder.RenameColumn(
                name: "Id",
                table: "ProductAssemblies",
                newName: "id");

            // File_Name is the one old column name that already has an underscore. It still
            // becomes file_name, while the model property keeps the name File_Name and maps to the
            // new column through HasColumnName.
            migrationBuilder.RenameColumn(
                name: "File_Name",
                table: "ProductAssemblies",
                newName: "file_name");

            migrationBuilder.RenameColumn(
                name: "CreatedAt",
                table: "ProductAssemblies",
                newName: "created_at");

            migrationBuilder.RenameColumn(
                name: "LastWriteTime",
                table: "ProductAssemblies",
                newName: "last_write_time");

            migrationBuilder.RenameColumn(
                name: "UpdatedAt",
                table: "ProductAssemblies",
                newName: "updated_at");

            migrationBuilder.RenameColumn(
                name: "Location",
                table: "ProductAssemblies",
                newName: "location");

            migrationBuilder.RenameColumn(
                name: "PackageUrl",
                table: "ProductAssemblies",
                newName: "package_url");

            migrationBuilder.RenameColumn(
                name: "Path",
                table: "ProductAssemblies",
                newName: "path");

            migrationBuilder.RenameColumn(
                name: "Platform",
                table: "ProductAssemblies",
                newName: "platform");

            migrationBuilder.RenameColumn(
                name: "Size",
                table: "ProductAssemblies",
                newName: "size");

            migrationBuilder.RenameColumn(
                name: "Version",
                table: "ProductAssemblies",
                newName: "version");

            migrationBuilder.RenameColumn(
                name: "VersionId",
                table: "ProductAssemblies",
                newName: "version_id");

            // After this rename, the unique index over file_name and path still rejects a second
            // assembly row with the same file name in the same path.
            migrationBuilder.RenameIndex(
                name: "IX_Assemblies_File_Name_Path",
                table: "ProductAssemblies",
                newName: "IX_ProductAssemblies_file_name_path");

            // Keys are added last because they name the lower-case id column. Each key is PK_
            // followed by the new table name; for example, ProductVersions gets
            // PK_ProductVersions.
            migrationBuilder.AddPrimaryKey(
                name: "PK_ProductVersions",
                table: "ProductVersions",
                column: "id");

            migrationBuilder.AddPrimaryKey(
                name: "PK_ProductUpdates",
                table: "ProductUpdates",
                column: "id");

            migrationBuilder.AddPrimaryKey(
                name: "PK_ProductSchedulers",
                table: "ProductSchedulers",
                column: "id");

            migrationBuilder.AddPrimaryKey(
                name: "PK_ProductAssemblies",
                table: "ProductAssemblies",
                column: "id");
        }

        /// <inheritdoc />
        protected override void Down(MigrationBuilder migrationBuilder)
        {
            // Down follows the same step order as Up. It drops the Product-prefixed keys first,
            // because their names would otherwise stay tied to table names that disappear once the
            // tables are renamed back.
            migrationBuilder.DropPrimaryKey(
                name: "PK_ProductVersions",
                table: "ProductVersions");

            migrationBuilder.DropPrimaryKey(
                name: "PK_ProductUpdates",
                table: "ProductUpdates");

            migrationBuilder.DropPrimaryKey(
                name: "PK_ProductSchedulers",
                table: "ProductSchedulers");

            migrationBuilder.DropPrimaryKey(
                name: "PK_ProductAssemblies",
                table: "ProductAssemblies");

            // Tables are restored before any column. Every RenameColumn and RenameIndex below
            // therefore refers to the old table names, such as Versions and UpdateHistory.
            migrationBuilder.RenameTable(
                name: "ProductVersions",
                newName: "Versions");

            migrationBuilder.RenameTable(
                name: "ProductUpdates",
                newName: "UpdateHistory");

            migrationBuilder.RenameTable(
                name: "ProductSchedulers",
                newName: "Schedulers");

            migrationBuilder.RenameTable(
                name: "ProductAssemblies",
                newName: "Assemblies");

            // Each call here reverses one rename from Up. For example, id on Versions becomes Id
            // again, which is the column the PK_Versions key added at the end points at.
            migrationBuilder.RenameColumn(
                name: "id",
                table: "Versions",
                newName: "Id");

            migrationBuilder.RenameColumn(
                name: "major",
                table: "Versions",
                newName: "Major");

            migrationBuilder.RenameColumn(
                name: "minor",
                table: "Versions",
                newName: "Minor");

            migrationBuilder.RenameColumn(
                name: "build",
                table: "Versions",
                newName: "Build");

            migrationBuilder.RenameColumn(
                name: "revision",
                table: "Versions",
                newName: "Revision");

            migrationBuilder.RenameColumn(
                name: "file_size",
                table: "Versions",
                newName: "FileSize");

            migrationBuilder.RenameColumn(
                name: "year",
                table: "Versions",
                newName: "Year");

            migrationBuilder.RenameColumn(
                name: "release",
                table: "Versions",
                newName: "Release");

            migrationBuilder.RenameColumn(
                name: "service_pack",
                table: "Versions",
                newName: "ServicePack");

            migrationBuilder.RenameColumn(
                name: "hotfix",
                table: "Versions",
                newName: "Hotfix");

            // The UpdateHistory columns go back to PascalCase. No statement in either direction
            // drops a table or column, so rows survive both Up and Down.
            migrationBuilder.RenameColumn(
                name: "id",
                table: "UpdateHistory",
                newName: "Id");

            migrationBuilder.RenameColumn(
                name: "created_at",
                table: "UpdateHistory",
                newName: "CreatedAt");

            migrationBuilder.RenameColumn(
                name: "from_version",
                table: "UpdateHistory",
                newName: "FromVersion");

            migrationBuilder.RenameColumn(
                name: "updated_at",
                table: "UpdateHistory",
                newName: "UpdatedAt");

            migrationBuilder.RenameColumn(
                name: "product_key",
                table: "UpdateHistory",
                newName: "ProductKey");

            migrationBuilder.RenameColumn(
                name: "to_version",
                table: "UpdateHistory",
                newName: "ToVersion");

            migrationBuilder.RenameColumn(
                name: "version_id",
                table: "UpdateHistory",
                newName: "VersionId");

            // Both UpdateHistory indexes get back the names they had before Up. Their definitions
            // stay as they are, so only the names change.
            migrationBuilder.RenameIndex(
                name: "IX_ProductUpdates_product_key",
                table: "UpdateHistory",
                newName: "IX_UpdateHistory_ProductKey");

            migrationBuilder.RenameIndex(
                name: "IX_ProductUpdates_product_key_from_version_to_version",
                table: "UpdateHistory",
                newName: "IX_UpdateHistory_ProductKey_FromVersion_ToVersion");

            // The Schedulers columns are restored one by one; as in Up, their order within the
            // table does not matter.
            migrationBuilder.RenameColumn(
                name: "channel",
                table: "Schedulers",
                newName: "Channel");

            migrationBuilder.RenameColumn(
                name: "id",
                table: "Schedulers",
                newName: "Id");

            migrationBuilder.RenameColumn(
                name: "download_url",
                table: "Schedulers",
                newName: "DownloadUrl");

            migrationBuilder.RenameColumn(
                name: "interval_minutes",
                table: "Schedulers",
                newName: "IntervalMinutes");

            migrationBuilder.RenameColumn(
                name: "is_enabled",
                table: "Schedulers",
                newName: "IsEnabled");

            migrationBuilder.RenameColumn(
                name: "last_run_at",
                table: "Schedulers",
                newName: "LastRunAt");

            migrationBuilder.RenameColumn(
                name: "next_run_at",
                table: "Schedulers",
                newName: "NextRunAt");

            migrationBuilder.RenameColumn(
                name: "product_code",
                table: "Schedulers",
                newName: "ProductCode");

            migrationBuilder.RenameColumn(
                name: "product_name",
                table: "Schedulers",
                newName: "ProductName");

            migrationBuilder.RenameColumn(
                name: "product_version",
                table: "Schedulers",
                newName: "ProductVersion");

            migrationBuilder.RenameColumn(
                name: "start_time",
                table: "Schedulers",
                newName: "StartTime");

            migrationBuilder.RenameIndex(
                name: "IX_ProductSchedulers_product_code_channel",
                table: "Schedulers",
                newName: "IX_Schedulers_ProductCode_Channel");

            migrationBuilder.RenameColumn(
                name: "description",
                table: "Assemblies",
                newName: "Description");

            migrationBuilder.RenameColumn(
                name: "id",
                table: "Assemblies",
                newName: "Id");

            // Restores the mixed spelling File_Name exactly, since the earlier schema and its
            // index name IX_Assemblies_File_Name_Path both use it.
            migrationBuilder.RenameColumn(
                name: "file_name",
                table: "Assemblies",
                newName: "File_Name");

            migrationBuilder.RenameColumn(
                name: "created_at",
                table: "Assemblies",
                newName: "CreatedAt");

            migrationBuilder.RenameColumn(
                name: "last_write_time",
                table: "Assemblies",
                newName: "LastWriteTime");

            migrationBuilder.RenameColumn(
                name: "updated_at",
                table: "Assemblies",
                newName: "UpdatedAt");

            migrationBuilder.RenameColumn(
                name: "location",
                table: "Assemblies",
                newName: "Location");

            migrationBuilder.RenameColumn(
                name: "package_url",
                table: "Assemblies",
                newName: "PackageUrl");

            migrationBuilder.RenameColumn(
                name: "path",
                table: "Assemblies",
                newName: "Path");

            migrationBuilder.RenameColumn(
                name: "platform",
                table: "Assemblies",
                newName: "Platform");

            migrationBuilder.RenameColumn(
                name: "size",
                table: "Assemblies",
                newName: "Size");

            migrationBuilder.RenameColumn(
                name: "version",
                table: "Assemblies",
                newName: "Version");

            migrationBuilder.RenameColumn(
                name: "version_id",
                table: "Assemblies",
                newName: "VersionId");

            // This index name must match the one Up started from, so that running Up again finds
            // it.
            migrationBuilder.RenameIndex(
                name: "IX_ProductAssemblies_file_name_path",
                table: "Assemblies",
                newName: "IX_Assemblies_File_Name_Path");

            // The old keys return on Id, so they must come after the column renames. A key added
            // earlier would name a column that does not exist yet.
            migrationBuilder.AddPrimaryKey(
                name: "PK_Versions",
                table: "Versions",
                column: "Id");

            migrationBuilder.AddPrimaryKey(
                name: "PK_UpdateHistory",
                table: "UpdateHistory",
                column: "Id");

            migrationBuilder.AddPrimaryKey(
                name: "PK_Schedulers",
                table: "Schedulers",
                column: "Id");

            migrationBuilder.AddPrimaryKey(
                name: "PK_Assemblies",
                table: "Assemblies",
                column: "Id");
        }

        /// <inheritdoc />
        protected override void BuildTargetModel(ModelBuilder modelBuilder)
        {
#pragma warning disable 612, 618
            modelBuilder
                .HasAnnotation("ProductVersion", "9.0.2");

            // Entities are named by their full type name as a string. This description of the
            // model therefore refers to names rather than to the CLR classes themselves.
            modelBuilder.Entity("Welvidex.Updater.Service.Models.Assembly.AssemblyModel", b =>
                {
                    // ValueGeneratedOnAdd lets the database assign the integer key on insert. A
                    // new entity left with Id 0 gets its key from the database when it is saved.
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("id");

                    // Every date and time in this model is a DateTimeOffset in a TEXT column. Here
                    // UpdatedAt is the only nullable one, so it is the only one a row may leave
                    // empty.
                    b.Property<DateTimeOffset>("CreatedAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("created_at");

                    b.Property<string>("Path")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("path");

                    // IsRequired makes the column NOT NULL, and HasMaxLength records a limit of
                    // 2000 characters while the column type stays TEXT. Path and Version are
                    // required but have no length limit.
                    b.Property<string>("Location")
                        .IsRequired()
                        .HasMaxLength(2000)
                        .HasColumnType("TEXT")
                        .HasColumnName("location");

                    b.Property<string>("Description")
                        .HasMaxLength(1000)
                        .HasColumnType("TEXT")
                        .HasColumnName("description");

                    b.Property<string>("Platform")
                        .IsRequired()
                        .HasMaxLength(100)
                        .HasColumnType("TEXT")
                        .HasColumnName("platform");

                    b.Property<string>("PackageUrl")
                        .IsRequired()
                        .HasMaxLength(1000)
                        .HasColumnType("TEXT")
                        .HasColumnName("package_url");

                    b.Property<long>("Size")
                        .HasColumnType("INTEGER")
                        .HasColumnName("size");

                    b.Property<string>("File_Name")
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName("file_name");

                    b.Property<DateTimeOffset?>("UpdatedAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("updated_at");

                    // VersionId is a plain integer column. This model declares no relationship to
                    // the versions entity, so no foreign key is described for it.
                    b.Property<int>("VersionId")
                        .HasColumnType("INTEGER")
                        .HasColumnName("version_id");

                    b.Property<string>("Version")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("version");

                    b.Property<DateTimeOffset>("LastWriteTime")
                        .HasColumnType("TEXT")
                        .HasColumnName("last_write_time");

                    b.HasKey("Id");

                    // This unique index over File_Name and Path carries the exact name Up gives
                    // it. Two rows named app.dll are accepted in different paths, but rejected in
                    // the same path.
                    b.HasIndex("File_Name", "Path")
                        .IsUnique()
                        .HasDatabaseName("IX_ProductAssemblies_file_name_path");

                    // Maps the entity to ProductAssemblies, the name RenameTable gives in Up.
                    b.ToTable("ProductAssemblies");
                });

            modelBuilder.Entity("Welvidex.Updater.Service.Models.Scheduler.SchedulerModel", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("id");

                    // product_name and product_code allow up to 255 characters, product_version 64
                    // and download_url 1000. All four are required.
                    b.Property<string>("ProductName")
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName("product_name");

                    b.Property<string>("ProductVersion")
                        .IsRequired()
                        .HasMaxLength(64)
                        .HasColumnType("TEXT")
                        .HasColumnName("product_version");

                    b.Property<string>("DownloadUrl")
                        .IsRequired()
                        .HasMaxLength(1000)
                        .HasColumnType("TEXT")
                        .HasColumnName("download_url");

                    // The bool is stored as an INTEGER, so each row holds a number for true or
                    // false.
                    b.Property<bool>("IsEnabled")
                        .HasColumnType("INTEGER")
                        .HasColumnName("is_enabled");

                    // LastRunAt and NextRunAt are nullable, so rows may leave them empty.
                    // StartTime and IntervalMinutes are non-nullable and always hold a value.
                    b.Property<DateTimeOffset?>("LastRunAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("last_run_at");

                    b.Property<DateTimeOffset?>("NextRunAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("next_run_at");

                    b.Property<string>("ProductCode")
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName("product_code");

                    b.Property<DateTimeOffset>("StartTime")
                        .HasColumnType("TEXT")
                        .HasColumnName("start_time");

                    b.Property<int>("IntervalMinutes")
                        .HasColumnType("INTEGER")
                        .HasColumnName("interval_minutes");

                    // Channel is required but has no length limit, unlike ProductCode. Together
                    // the two form the unique index below.
                    b.Property<string>("Channel")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("channel");

                    b.HasKey("Id");

                    // Inserting a second scheduler with the same product code and channel fails at
                    // the database. The same code on another channel is accepted.
                    b.HasIndex("ProductCode", "Channel")
                        .IsUnique()
                        .HasDatabaseName("IX_ProductSchedulers_product_code_channel");

                    b.ToTable("ProductSchedulers");
                });

            modelBuilder.Entity("Welvidex.Updater.Service.Models.Update.UpdateHistoryModel", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("id");

                    b.Property<DateTimeOffset>("CreatedAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("created_at");

                    b.Property<string>("FromVersion")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("from_version");

                    b.Property<DateTimeOffset?>("UpdatedAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("updated_at");

                    // ProductKey is required and limited to 255 characters. It is the first column
                    // of both indexes below, so a lookup by product key alone can use either.
                    b.Property<string>("ProductKey")
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName("product_key");

                    b.Property<int>("VersionId")
                        .HasColumnType("INTEGER")
                        .HasColumnName("version_id");

                    b.Property<string>("ToVersion")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("to_version");

                    b.HasKey("Id");

                    // Neither index on this entity is unique, so several history rows may record
                    // the same product moving between the same two versions.
                    b.HasIndex("ProductKey")
                        .HasDatabaseName("IX_ProductUpdates_product_key");

                    b.HasIndex("ProductKey", "FromVersion", "ToVersion")
                        .HasDatabaseName("IX_ProductUpdates_product_key_from_version_to_version");

                    b.ToTable("ProductUpdates");
                });

            modelBuilder.Entity("Welvidex.Updater.Service.Models.Version.VersionModel", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("id");

                    // Major, Minor, Build and Revision are non-nullable integers. Year, Release,
                    // ServicePack and Hotfix form a second set of non-nullable integers in the
                    // same row.
                    b.Property<int>("Major")
                        .HasColumnType("INTEGER")
                        .HasColumnName("major");

                    b.Property<int>("Minor")
                        .HasColumnType("INTEGER")
                        .HasColumnName("minor");

                    b.Property<int>("Build")
                        .HasColumnType("INTEGER")
                        .HasColumnName("build");

                    b.Property<int>("Revision")
                        .HasColumnType("INTEGER")
                        .HasColumnName("revision");

                    // FileSize is the only nullable number in this entity, so a version row can be
                    // stored without a size.
                    b.Property<long?>("FileSize")
                        .HasColumnType("INTEGER")
                        .HasColumnName("file_size");

                    b.Property<int>("Year")
                        .HasColumnType("INTEGER")
                        .HasColumnName("year");

                    b.Property<int>("Release")
                        .HasColumnType("INTEGER")
                        .HasColumnName("release");

                    b.Property<int>("ServicePack")
                        .HasColumnType("INTEGER")
                        .HasColumnName("service_pack");

                    b.Property<int>("Hotfix")
                        .HasColumnType("INTEGER")
                        .HasColumnName("hotfix");

                    // This entity has no index besides its key, so id is its only indexed column.
                    b.HasKey("Id");

                    // Maps the entity to ProductVersions, matching the first RenameTable in Up.
                    b.ToTable("ProductVersions");
                });
#pragma warning restore 612, 618
        }
    }
}
