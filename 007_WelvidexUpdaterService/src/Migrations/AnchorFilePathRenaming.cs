/*
 * Renames the AnchorFilePath and AnchorFileHash columns of the UpdateCatalogs table to
 * AnchorMetadataPath and AnchorMetadataHash. EF Core runs Up when this migration is applied and
 * Down when it is reverted, and Down undoes exactly what Up did. BuildTargetModel does not touch
 * the database. It describes all four tables (AppTypes, UpdateCatalogs, CatalogCandidates and
 * UpdateStatistics) as the model stands once Up has run, so the column names there must agree with
 * the names Up produces.
 */
using System;
using Microsoft.EntityFrameworkCore.Migrations;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Welvidex.Updater.Service.Data;

#nullable disable

namespace Welvidex.Updater.Service.Migrations
{
    /// <inheritdoc />
    [DbContext(typeof(ProductStorageDbContext))]
    [Migration("20260402153610_AnchorFilePathRenaming")]
    public class AnchorFilePathRenaming : Migration
    {
        /// <inheritdoc />
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // Renaming in place keeps each row's stored value; dropping the column and adding a
            // new one would lose the existing paths.
            migrationBuilder.RenameColumn(
                name: "AnchorFilePath",
                table: "UpdateCatalogs",
                newName: "AnchorMetadataPath");

            // The hash column is renamed separately from the path column, so each call needs the
            // exact old name.
            migrationBuilder.RenameColumn(
                name: "AnchorFileHash",
                table: "UpdateCatalogs",
                newName: "AnchorMetadataHash");
        }

        /// <inheritdoc />
        protected override void Down(MigrationBuilder migrationBuilder)
        {
            // Down takes the names Up produced back to the old ones. If either name here stops
            // matching Up, reverting fails because the column is not found.
            migrationBuilder.RenameColumn(
                name: "AnchorMetadataPath",
                table: "UpdateCatalogs",
                newName: "AnchorFilePath");

            migrationBuilder.RenameColumn(
                name: "AnchorMetadataHash",
                table: "UpdateCatalogs",
                newName: "AnchorFileHash");
        }

        /// <inheritdoc />
        protected override void BuildTargetModel(ModelBuilder modelBuilder)
        {
#pragma warning disable 612, 618
            // Sets the identifier length limit of 64 that EF Core applies to names it derives
            // itself.
            modelBuilder
                .HasAnnotation("Relational:MaxIdentifierLength", 64);

            // Entities are referenced by type name as a string, so this model does not depend on
            // the current shape of the entity classes.
            modelBuilder.Entity("Welvidex.Updater.Service.Entities.AppTypeEntity", b =>
                {
                    // The database supplies the key on insert, so new rows need no Id set.
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("Id");

                    // Date values are stored as TEXT columns throughout this model.
                    b.Property<DateTimeOffset>("AddedAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("AddedAt");

                    b.Property<string>("DisplayName")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("DisplayName");

                    // Descriptions are required and limited to 2000 characters.
                    b.Property<string>("Description")
                        .IsRequired()
                        .HasMaxLength(2000)
                        .HasColumnType("TEXT")
                        .HasColumnName("Description");

                    // This is the only string in AppTypes without IsRequired, so it is the only
                    // one whose column accepts null.
                    b.Property<string>("ExecutableOptions")
                        .HasMaxLength(1000)
                        .HasColumnType("TEXT")
                        .HasColumnName("ExecutableOptions");

                    b.Property<string>("ExecutableFileName")
                        .IsRequired()
                        .HasMaxLength(100)
                        .HasColumnType("TEXT")
                        .HasColumnName("ExecutableFileName");

                    b.Property<string>("ExecutableSubFolder")
                        .IsRequired()
                        .HasMaxLength(1000)
                        .HasColumnType("TEXT")
                        .HasColumnName("ExecutableSubFolder");

                    // The timeout is a 64-bit value in milliseconds, stored as INTEGER.
                    b.Property<long>("ExecutionTimeoutMilliseconds")
                        .HasColumnType("INTEGER")
                        .HasColumnName("ExecutionTimeoutMilliseconds");

                    b.Property<string>("ExtractionSubFolder")
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName("ExtractionSubFolder");

                    // The completion time is nullable, unlike the non-null AddedAt and UpdatedAt.
                    b.Property<DateTimeOffset?>("InstallationCompletedAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("InstallationCompletedAt");

                    // The state is kept as a plain integer column.
                    b.Property<int>("InstallationState")
                        .HasColumnType("INTEGER")
                        .HasColumnName("InstallationState");

                    b.Property<string>("UninstallStringKey")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("UninstallStringKey");

                    b.Property<DateTimeOffset>("UpdatedAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("UpdatedAt");

                    b.HasKey("Id");

                    // Two app types may share a DisplayName only if their ExtractionSubFolder
                    // differs. For example, the pairs ("a", "X") and ("b", "X") may coexist, but a
                    // second ("a", "X") is rejected.
                    b.HasIndex("ExtractionSubFolder", "DisplayName")
                        .IsUnique()
                        .HasDatabaseName("IX_AppTypes_ExtractionSubFolder_DisplayName");

                    // A null schema means the table takes the provider's default schema.
                    b.ToTable("AppTypes", (string)null);
                });

            modelBuilder.Entity("Welvidex.Updater.Service.Entities.UpdateCatalogEntity", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("Id");

                    b.Property<string>("CatalogName")
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName("CatalogName");

                    // The renamed hash column keeps its 64-character limit and stays required,
                    // because RenameColumn changes only the name.
                    b.Property<string>("AnchorMetadataHash")
                        .IsRequired()
                        .HasMaxLength(64)
                        .HasColumnType("TEXT")
                        .HasColumnName("AnchorMetadataHash");

                    b.Property<string>("CatalogFilePath")
                        .IsRequired()
                        .HasMaxLength(1000)
                        .HasColumnType("TEXT")
                        .HasColumnName("CatalogFilePath");

                    // The boolean is stored in an INTEGER column.
                    b.Property<bool>("IsActive")
                        .HasColumnType("INTEGER")
                        .HasColumnName("IsActive");

                    b.Property<DateTimeOffset?>("LastSeenAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("LastSeenAt");

                    b.Property<DateTimeOffset?>("LastProcessedAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("LastProcessedAt");

                    b.Property<string>("ProductKey")
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName("ProductKey");

                    b.Property<DateTimeOffset>("DiscoveredAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("DiscoveredAt");

                    b.Property<int>("SevenZipCpu")
                        .HasColumnType("INTEGER")
                        .HasColumnName("SevenZipCpu");

                    // The renamed path column has no length limit, unlike CatalogFilePath, which
                    // is capped at 1000.
                    b.Property<string>("AnchorMetadataPath")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("AnchorMetadataPath");

                    b.HasKey("Id");

                    // At most one catalog row may exist for each pair of ProductKey and
                    // AnchorMetadataPath.
                    b.HasIndex("ProductKey", "AnchorMetadataPath")
                        .IsUnique()
                        .HasDatabaseName("IX_UpdateCatalogs_ProductKey_AnchorMetadataPath");

                    b.ToTable("UpdateCatalogs", (string)null);
                });

            // Candidate rows carry the product, catalog path, anchor path and CPU value, but have
            // no hash, name or activity columns.
            modelBuilder.Entity("Welvidex.Updater.Service.Entities.CatalogCandidateEntity", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("Id");

                    b.Property<DateTimeOffset>("DiscoveredAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("DiscoveredAt");

                    // Here CatalogFilePath is required but has no length limit.
                    b.Property<string>("CatalogFilePath")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("CatalogFilePath");

                    b.Property<DateTimeOffset?>("LastSeenAt")
                        .HasColumnType("TEXT")
                        .HasColumnName("LastSeenAt");

                    b.Property<string>("ProductKey")
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName("ProductKey");

                    b.Property<int>("SevenZipCpu")
                        .HasColumnType("INTEGER")
                        .HasColumnName("SevenZipCpu");

                    b.Property<string>("AnchorMetadataPath")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("AnchorMetadataPath");

                    b.HasKey("Id");

                    // This index is not unique, so any number of candidates may share a
                    // ProductKey.
                    b.HasIndex("ProductKey")
                        .HasDatabaseName("IX_CatalogCandidates_ProductKey");

                    // This index is also not unique, so the same product, catalog and anchor
                    // combination may appear in several candidate rows.
                    b.HasIndex("ProductKey", "CatalogFilePath", "AnchorMetadataPath")
                        .HasDatabaseName("IX_CatalogCandidates_ProductKey_CatalogFilePath_AnchorMetadataPath");

                    b.ToTable("CatalogCandidates", (string)null);
                });

            // Each statistics row is a set of counters that are required and non-null.
            modelBuilder.Entity("Welvidex.Updater.Service.Entities.UpdateStatisticsEntity", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("Id");

                    b.Property<int>("CheckCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("CheckCount");

                    b.Property<int>("DownloadCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("DownloadCount");

                    b.Property<int>("FailedDownloadCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("FailedDownloadCount");

                    b.Property<int>("FailedInstallationCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("FailedInstallationCount");

                    // This is the only nullable column in the table, so a row can exist without a
                    // last run duration.
                    b.Property<long?>("LastRunDurationMilliseconds")
                        .HasColumnType("INTEGER")
                        .HasColumnName("LastRunDurationMilliseconds");

                    b.Property<int>("InstalledCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("InstalledCount");

                    b.Property<int>("PendingCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("PendingCount");

                    b.Property<int>("SkippedVersionsCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("SkippedVersionsCount");

                    b.Property<int>("UpToDateCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("UpToDateCount");

                    b.HasKey("Id");

                    // Beyond the key, the table has no indexes, so lookups on other columns scan
                    // the whole table.
                    b.ToTable("UpdateStatistics", (string)null);
                });
#pragma warning restore 612, 618
        }
    }
}
